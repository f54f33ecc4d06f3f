// Report viewer for JR.aspx (inlined by the page): draws report prmresource into #DivJRViwer with auth cnfgauth.
(function () {
    function draw() {
        var box = document.getElementById('DivJRViwer');
        if (typeof visualize !== 'function') {
            if (box) { box.textContent = 'No se pudo cargar el servidor de informes.'; }
            return;
        }
        visualize({ auth: window.cnfgauth }, function (v) {
            v.report({
                resource: window.prmresource,
                container: '#DivJRViwer',
                error: function (err) { if (box) { box.textContent = 'Error en el informe: ' + (err && err.message ? err.message : err); } }
            });
        }, function (err) {
            if (box) { box.textContent = 'Error al conectar con el servidor de informes: ' + (err && err.message ? err.message : err); }
        });
    }
    if (window.jQuery) { window.jQuery(draw); }
    else if (document.readyState === 'loading') { document.addEventListener('DOMContentLoaded', draw); }
    else { draw(); }
})();
