<!DOCTYPE html>
<!-- Stand-in for the electronic-signature application (an outside host, not rebuilt): nginx serves
     this static page under /webfirma/. It lists the documents of the token it is given (tk=) and
     "Firmar" records them as signed through the intranet's ws/firmas.ashx, then returns to the
     calling page's flow (its signature dialog's hidden button). -->
<html>
<head><meta charset="utf-8"><title>Firma electrónica</title></head>
<body>
<h3>Firma electrónica (sustituto)</h3>
<ul id="documentos"></ul>
<button id="firmar" type="button">Firmar</button>
<script>
var tk = new URLSearchParams(location.search).get('tk') || '';
var servicio = '/ws/firmas.ashx?tk=' + encodeURIComponent(tk);
function pintar(docs) {
    document.getElementById('documentos').innerHTML = docs.map(function (d) {
        return '<li>' + d.documento.replace(/</g, '&lt;') + (d.firmado ? ' (firmado)' : '') + '</li>';
    }).join('');
}
fetch(servicio, { credentials: 'include' }).then(function (r) { return r.json(); }).then(pintar);
document.getElementById('firmar').onclick = function () {
    fetch(servicio, { method: 'POST', credentials: 'include' }).then(function (r) { return r.json(); }).then(function (docs) {
        pintar(docs);
        var boton = window.parent && window.parent.document.getElementById('WUCFirmaDocumentos_ButtonFirmado');
        if (boton) boton.click();
    });
};
</script>
</body>
</html>
