// Report viewer for WFJRView2.aspx: visualizeReport.create(options) draws options.reportUri into #container_preview.
var visualizeReport = (function ($) {
    // [{name, value}, ...] -> {name: [value, ...]}
    function toParams(list) {
        var out = {}, i, p;
        for (i = 0; list && i < list.length; i++) {
            p = list[i];
            if (!p || !p.name) { continue; }
            if (!out[p.name]) { out[p.name] = []; }
            out[p.name].push(p.value);
        }
        return out;
    }

    function showError(text, err) {
        $('#container_preview').text(text + (err && err.message ? err.message : (err || '')));
    }

    function create(options) {
        options = options || {};
        var params = toParams(options.params_plan);
        $(function () {
            if (typeof visualize !== 'function') { showError('No se pudo cargar el servidor de informes.'); return; }
            visualize({ auth: options.jrsAuth }, function (v) {
                v.report({
                    resource: options.reportUri,
                    container: '#container_preview',
                    params: params,
                    error: function (err) { showError('Error en el informe: ', err); }
                });
            }, function (err) { showError('Error al conectar con el servidor de informes: ', err); });
        });
    }

    return { create: create, toParams: toParams };
})(jQuery);
