// The forms' lookups (AjaxEngine.aspx): as the user types in a box (oninput), the matches of its kind show
// under it; a click on one calls UpdateAjaxControl('text|returnControl|caller|code[|kind]'), which
// puts the choice where the page's save reads it. caller is the id of the code box, if any.
function Lookup(box, kind, returnControl, codeBox) {
    var list = document.getElementById(box.id + '_lookup');
    if (!list) {
        list = document.createElement('div');
        list.id = box.id + '_lookup';
        list.className = 'lookup';
        list.style.position = 'absolute';
        box.parentNode.insertBefore(list, box.nextSibling);
    }
    var request = new XMLHttpRequest(), text = box.value;
    request.open('GET', 'AjaxEngine.aspx?param=' + encodeURIComponent(kind + '|' + returnControl + '|' + text.replace(/\|/g, '') + '|' + (codeBox || '')), true);
    // An answer for an older text, come late, is not shown.
    request.onload = function () { if (box.value == text) { list.innerHTML = request.responseText; list.style.display = ''; } };
    request.send();
}

// A user's code typed in codeBox: his name goes to nameBox.
function LookupCode(codeBox, nameBox) {
    var request = new XMLHttpRequest();
    request.open('GET', 'AjaxEngine.aspx?param=' + encodeURIComponent('karbarCode|' + nameBox + '|' + codeBox.value.replace(/\|/g, '') + '|' + codeBox.id), true);
    request.onload = function () { if (request.responseText != '') UpdateAjaxControl(request.responseText); };
    request.send();
}

// A list box gets the item (selected, if it lists it already) and its hidden ...ViewState field the
// "name|code;" entry; a text box gets the text, and the code box the code.
function UpdateAjaxControl(value) {
    var parts = value.split('|'), target = document.getElementById(parts[1]), code = document.getElementById(parts[2]), i;
    if (target.tagName == 'SELECT') {
        for (i = 0; i < target.options.length && target.options[i].value != parts[3]; i++);
        if (i < target.options.length) target.options[i].selected = true;
        else {
            target.options.add(new Option(parts[0], parts[3]));
            var state = document.getElementById(parts[1] + 'ViewState');
            if (state) state.value += parts.slice(0, 1).concat(parts.slice(3)).join('|') + ';';
        }
    } else {
        target.value = parts[0];
        if (code) code.value = parts[3];
    }
    var lists = document.querySelectorAll('div.lookup');
    for (i = 0; i < lists.length; i++) lists[i].style.display = 'none';
}
