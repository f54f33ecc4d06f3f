// Report browser for WFJRWizard.aspx: lists the reports of a report-server folder and draws the chosen one.

// Reloads #iframeA (setInterval) by setting its src to itself; does nothing when it has no src.
function autoReloadIFrame() {
    var f = document.getElementById('iframeA');
    var src = f ? f.getAttribute('src') : null;
    if (src) { f.setAttribute('src', src); }
}

var visualizeWizard = (function ($) {
    var opts = {};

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

    function message(err) { return err && err.message ? err.message : (err || ''); }

    function create(options) {
        opts = options || {};
    }

    function drawReport(v, uri) {
        v.report({
            resource: uri,
            container: '#container_preview_wizard_report',
            params: toParams(opts.params_plan),
            error: function (err) { $('#container_preview_wizard_report').text('Error en el informe: ' + message(err)); }
        });
    }

    function addLink($list, v, item) {
        $('<a href="#"></a>').text(item.label || item.uri).attr('title', item.uri)
            .on('click', function (e) { e.preventDefault(); drawReport(v, item.uri); })
            .appendTo($('<li></li>').appendTo($list));
    }

    // mode: 'MASTER' (the only mode the page uses) lists the folder's reports.
    function launchVisualizeJs(mode) {
        $(function () {
            var $host = $('#container_preview_ifr').empty().attr('data-mode', mode || 'MASTER');
            var $list = $('<ul class="visualize-wizard-list"></ul>').appendTo($host);
            var $box = $('<div id="container_preview_wizard_report"></div>').appendTo($host);
            if (typeof visualize !== 'function') { $box.text('No se pudo cargar el servidor de informes.'); return; }
            visualize({ auth: opts.jrsAuth }, function (v) {
                v.resourcesSearch({
                    folderUri: opts.folderUri,
                    recursive: true,
                    types: ['reportUnit'],
                    success: function (items) {
                        if (!items || items.length === 0) { $box.text('No hay informes en esta carpeta.'); return; }
                        for (var i = 0; i < items.length; i++) { addLink($list, v, items[i]); }
                    },
                    error: function (err) { $box.text('Error al leer la carpeta: ' + message(err)); }
                });
            }, function (err) { $box.text('Error al conectar con el servidor de informes: ' + message(err)); });
        });
    }

    return { create: create, launchVisualizeJs: launchVisualizeJs, toParams: toParams };
})(jQuery);
