// Stand-in for the report server's client library, served by nginx as <server>/client/visualize.js.
// It draws a plain box instead of a report and lists reports from <server>/carpetas.json (no other calls).
(function (window, document) {
    'use strict';
    // <server> is this script's own address less "/client/visualize.js" (read once, at load).
    var BASE = (function () {
        var me = document.currentScript, all, i;
        if (!me) {
            all = document.getElementsByTagName('script');
            for (i = all.length - 1; i >= 0 && !me; i--) {
                if (/\/client\/visualize\.js(\?|$)/.test(all[i].getAttribute('src') || '')) { me = all[i]; }
            }
        }
        return me ? me.getAttribute('src').replace(/\/client\/visualize\.js(\?.*)?$/, '') : '';
    })();

    function first(o, names) {
        for (var i = 0; i < names.length; i++) {
            if (o && o[names[i]] !== undefined && o[names[i]] !== null) { return String(o[names[i]]); }
        }
        return '';
    }

    function fail(cb, msg) {
        if (typeof cb === 'function') { cb({ message: msg }); }
    }

    function findContainer(c) {
        if (typeof c === 'string') { return document.querySelector(c); }
        if (c && c.jquery) { return c[0] || null; }
        return c || null;
    }

    function line(tag, text) {
        var e = document.createElement(tag);
        e.textContent = text;
        return e;
    }

    // params: {name: [values]} or [{name, value}]
    function paramLines(params) {
        var out = [], k, i, v;
        if (Object.prototype.toString.call(params) === '[object Array]') {
            for (i = 0; i < params.length; i++) {
                if (params[i]) { out.push(params[i].name + ' = ' + params[i].value); }
            }
        } else if (params && typeof params === 'object') {
            for (k in params) {
                if (Object.prototype.hasOwnProperty.call(params, k)) {
                    v = params[k];
                    out.push(k + ' = ' + (Object.prototype.toString.call(v) === '[object Array]' ? v.join(', ') : v));
                }
            }
        }
        return out;
    }

    function report(auth, o) {
        o = o || {};
        var box = findContainer(o.container), div, ul, ps, i;
        if (!box) { fail(o.error, 'Contenedor no encontrado: ' + o.container); return; }
        div = document.createElement('div');
        div.className = 'report-server-stub';
        div.style.cssText = 'border:1px solid #888;padding:8px;margin:4px;background:#f8f8f8';
        div.appendChild(line('p', 'Informe: ' + (o.resource || '')));
        ul = document.createElement('ul');
        ps = paramLines(o.params);
        for (i = 0; i < ps.length; i++) { ul.appendChild(line('li', ps[i])); }
        div.appendChild(ul);
        div.appendChild(line('p', 'Usuario: ' + first(auth, ['name', 'user', 'username', 'userName']) +
            ' / Organizaci\u00f3n: ' + first(auth, ['organization', 'org', 'tenant'])));
        box.innerHTML = '';
        box.appendChild(div);
        if (typeof o.success === 'function') { o.success({ resource: o.resource }); }
    }

    function resourcesSearch(o) {
        o = o || {};
        var folder = String(o.folderUri || '').replace(/\/+$/, '') + '/';
        var xhr = new XMLHttpRequest();
        xhr.open('GET', BASE + '/carpetas.json', true);
        xhr.onreadystatechange = function () {
            if (xhr.readyState !== 4) { return; }
            if (xhr.status !== 200) { fail(o.error, 'Error ' + xhr.status + ' al leer la carpeta'); return; }
            var data, list = [], i, r, rest;
            try { data = JSON.parse(xhr.responseText); } catch (e) { fail(o.error, 'Respuesta no v\u00e1lida'); return; }
            var wantsReports = !o.types || o.types.length === 0 || (',' + o.types.join(',') + ',').indexOf(',reportUnit,') >= 0;
            for (i = 0; wantsReports && data && data.reports && i < data.reports.length; i++) {
                r = data.reports[i];
                if (r && typeof r.uri === 'string' && r.uri.indexOf(folder) === 0) {
                    rest = r.uri.substring(folder.length);
                    if (o.recursive === false && rest.indexOf('/') >= 0) { continue; }
                    list.push({ uri: r.uri, label: r.label || r.uri, resourceType: 'reportUnit' });
                }
            }
            if (typeof o.success === 'function') { o.success(list); }
        };
        xhr.send();
    }

    // visualize(config, success, error); config.auth is kept for the boxes drawn later.
    window.visualize = function (config, success, error) {
        if (typeof config === 'function') { error = success; success = config; config = {}; }
        var auth = (config && config.auth) || {};
        var v = {
            report: function (o) { report(auth, o); },
            resourcesSearch: resourcesSearch
        };
        function go() {
            try { if (typeof success === 'function') { success(v); } } catch (e) { fail(error, e.message); }
        }
        if (document.readyState === 'loading') {
            document.addEventListener('DOMContentLoaded', go);
        } else {
            window.setTimeout(go, 0);
        }
    };
})(window, document);
