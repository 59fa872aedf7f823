Namespace Internal

    ''' <summary>
    ''' The browser script that the grid's markup calls. The grid registers it once a page.
    ''' </summary>
    Public Class ClientScript

        ''' <summary>
        ''' A whole script block. Every request field is named "Dorrimex" &amp; tag &amp; suffix; a
        ''' field that this render left out is added as a hidden input, so the post carries it.
        ''' Links and rows have no form of their own, so the enclosing FORM is looked up.
        ''' Functions that post from a link return false, so the browser doesn't follow href="#";
        ''' a submit button is left to post itself, so its own name is sent.
        ''' Rich-text editors (HtmlEditor): the element with id "elrenexEditor" &amp; tag &amp; "_" &amp;
        ''' textarea id holds a page whose element with id "axpEditor" is the text: a textarea
        ''' (its value) or any other element, such as a contentEditable body (its innerHTML).
        ''' The text goes into the editor at page load and back into the textarea before each
        ''' post; the editor page may call parent.__axpeditors(true, window.frameElement) once
        ''' it has loaded.
        ''' editPerformUpdates doesn't change the script: the server alone acts on it.
        ''' </summary>
        Public Shared Function GetDefaultJS(ByVal editPerformUpdates As Boolean) As String
            Dim lines() As String = { _
                "<script type=""text/javascript"">", _
                "function __axpform(el) {", _
                "  var n = el;", _
                "  if (el && el.form) return el.form;", _
                "  while (n) {", _
                "    if (n.nodeName && String(n.nodeName).toUpperCase() == 'FORM') return n;", _
                "    n = n.parentNode;", _
                "  }", _
                "  return document.forms[0];", _
                "}", _
                "function __axpfield(f, name, value) {", _
                "  var i, e, t, found = false;", _
                "  if (!f) return;", _
                "  value = (value == null) ? '' : String(value);", _
                "  for (i = 0; i < f.elements.length; i++) {", _
                "    e = f.elements[i];", _
                "    t = String(e.type).toLowerCase();", _
                "    if (e.name == name && t != 'submit' && t != 'image' && t != 'button' && t != 'reset') {", _
                "      e.value = value;", _
                "      found = true;", _
                "    }", _
                "  }", _
                "  if (!found && value != '') {", _
                "    e = document.createElement('input');", _
                "    e.type = 'hidden';", _
                "    e.name = name;", _
                "    e.value = value;", _
                "    f.appendChild(e);", _
                "  }", _
                "}", _
                "function __axporder(f, p, orderBy, desc) {", _
                "  __axpfield(f, p + 'OrderByFields', orderBy);", _
                "  __axpfield(f, p + 'OrderByDesc', String(desc).toLowerCase() == 'true' ? 'true' : 'false');", _
                "}", _
                "function __axpeditors(load, only) {", _
                "  var tags = ['object', 'iframe'], i, j, k, list, ed, id, ta, d, box;", _
                "  for (i = 0; i < tags.length; i++) {", _
                "    list = document.getElementsByTagName(tags[i]);", _
                "    for (j = 0; j < list.length; j++) {", _
                "      ed = list[j];", _
                "      id = String(ed.id || '');", _
                "      if ((only && ed != only) || id.indexOf('elrenexEditor') != 0) continue;", _
                "      ta = null;", _
                "      for (k = id.indexOf('_'); k >= 0 && !ta; k = id.indexOf('_', k + 1)) {", _
                "        ta = document.getElementById(id.substring(k + 1));", _
                "        if (ta && String(ta.nodeName).toUpperCase() != 'TEXTAREA') ta = null;", _
                "      }", _
                "      if (!ta) continue;", _
                "      try {", _
                "        d = ed.contentDocument || (ed.contentWindow && ed.contentWindow.document);", _
                "        box = d ? d.getElementById('axpEditor') : null;", _
                "        if (!box) continue;", _
                "        if (String(box.nodeName).toUpperCase() == 'TEXTAREA') {", _
                "          if (load) box.value = ta.value; else ta.value = box.value;", _
                "        } else {", _
                "          if (load) box.innerHTML = ta.value; else ta.value = box.innerHTML;", _
                "        }", _
                "      } catch (ex) { }", _
                "    }", _
                "  }", _
                "}", _
                "function __axpinner(el) {", _
                "  var e = window.event, n = e ? (e.target || e.srcElement) : null;", _
                "  if (!el || String(el.nodeName).toUpperCase() != 'TR') return false;", _
                "  while (n && n != el) {", _
                "    if (/^(A|INPUT|SELECT|TEXTAREA|BUTTON|LABEL|OBJECT)$/i.test(String(n.nodeName))) return true;", _
                "    n = n.parentNode;", _
                "  }", _
                "  return false;", _
                "}", _
                "function __axpsetformElValue(el, tag, suffix, value) {", _
                "  __axpfield(__axpform(el), 'Dorrimex' + tag + suffix, value);", _
                "  return true;", _
                "}", _
                "function __axpsubmit(el) {", _
                "  var f = __axpform(el), t = (el && el.type) ? String(el.type).toLowerCase() : '';", _
                "  __axpeditors(false);", _
                "  if (t == 'submit' || t == 'image') return true;", _
                "  if (f && (!f.onsubmit || f.onsubmit() != false)) {", _
                "    if (f.submit && f.submit.nodeName) document.createElement('form').submit.call(f);", _
                "    else f.submit();", _
                "  }", _
                "  return false;", _
                "}", _
                "function __axporderby(el, tag, col, desc) {", _
                "  var f = __axpform(el), p = 'Dorrimex' + tag;", _
                "  __axporder(f, p, col, desc);", _
                "  __axpfield(f, p + 'CurrRecord', '1');", _
                "  return __axpsubmit(el);", _
                "}", _
                "function __axpformopen(el, tag, orderBy, pk, recNo, desc) {", _
                "  var f = __axpform(el), p = 'Dorrimex' + tag;", _
                "  if (__axpinner(el)) return true;", _
                "  __axpfield(f, p + 'FormDisplay', 'FORMONEREC');", _
                "  __axpfield(f, p + 'PK', pk);", _
                "  __axpfield(f, p + 'Bookmark', recNo);", _
                "  __axpfield(f, p + 'CurrRecord', recNo);", _
                "  __axporder(f, p, orderBy, desc);", _
                "  return __axpsubmit(el);", _
                "}", _
                "function __axpformadd(el, tag, orderBy, currRec, prevRec, desc) {", _
                "  var f = __axpform(el), p = 'Dorrimex' + tag;", _
                "  __axpfield(f, p + 'FormAddG', '1');", _
                "  __axpfield(f, p + 'FormDisplay', 'FORMONEREC');", _
                "  __axpfield(f, p + 'CurrRecord', currRec);", _
                "  __axpfield(f, p + 'PK', '');", _
                "  __axporder(f, p, orderBy, desc);", _
                "  return __axpsubmit(el);", _
                "}", _
                "function __axpgridview(el, tag, orderBy, startRec, desc) {", _
                "  var f = __axpform(el), p = 'Dorrimex' + tag;", _
                "  __axpfield(f, p + 'FormDisplay', '');", _
                "  __axpfield(f, p + 'CurrRecord', startRec);", _
                "  __axpfield(f, p + 'Bookmark', '');", _
                "  __axpfield(f, p + 'PK', '');", _
                "  __axpfield(f, p + 'FormEdit', '');", _
                "  __axpfield(f, p + 'FormInsert', '');", _
                "  __axpfield(f, p + 'FormAddG', '');", _
                "  __axporder(f, p, orderBy, desc);", _
                "  return __axpsubmit(el);", _
                "}", _
                "if (window.addEventListener) window.addEventListener('load', function () { __axpeditors(true); }, false);", _
                "else if (window.attachEvent) window.attachEvent('onload', function () { __axpeditors(true); });", _
                "function __axprowclick(el, tag, pk) {", _
                "  if (__axpinner(el)) return true;", _
                "  __axpfield(__axpform(el), 'Dorrimex' + tag + 'RowClick', pk);", _
                "  return __axpsubmit(el);", _
                "}", _
                "</script>"}
            Return String.Join(vbCrLf, lines) & vbCrLf
        End Function

    End Class

End Namespace
