// Client script of the site's forms: validation helpers
var ew_Forms = {};

function ew_Language(phrases) {
	this.Phrase = function(id) { return (id in phrases) ? phrases[id] : id; };
}

function ew_Form(id) {
	this.ID = id;
	this.ValidateRequired = true;
	this.Row = {};
	this.Validate = function(fobj) { return true; };
	this.Form_CustomValidate = function(fobj) { return true; };
	this.GetElements = function(name) {
		var f = document.getElementById(this.ID);
		return f ? f.elements[name] : null;
	};
	this.SetupRowIndex = function(i) { this.Row.RowIndex = i; };
	ew_Forms[id] = this;
}

// Element or radio/checkbox group has a value
function ew_HasValue(elm) {
	if (!elm) return false;
	if (elm.tagName === undefined && elm.length !== undefined) {
		for (var i = 0; i < elm.length; i++)
			if (ew_HasValue(elm[i])) return true;
		return false;
	}
	if (elm.type == "checkbox" || elm.type == "radio") return elm.checked;
	return String(elm.value).replace(/^\s+|\s+$/g, "") != "";
}

// Upload action chosen (hidden input or radio group)
function ew_HasValue2(elm) {
	return (elm.type == "hidden") ? elm.value != "" : ew_HasValue(elm);
}

function ew_OnError(form, elm, msg) {
	alert(msg);
	var e = (elm.tagName === undefined && elm.length) ? elm[0] : elm;
	if (e.focus) e.focus();
	return false;
}

function ew_CheckInteger(value) {
	return value == "" || /^[+-]?\d+$/.test(value);
}

// Field values of a form row, by field name
function ew_ElementsToRow(fobj, infix) {
	var row = {}, prefix = "x" + infix + "_";
	for (var i = 0; i < fobj.elements.length; i++) {
		var elm = fobj.elements[i];
		if (elm.name.indexOf(prefix) == 0 && (!/checkbox|radio/.test(elm.type) || elm.checked))
			row[elm.name.substr(prefix.length)] = elm.value;
	}
	return row;
}

// Validate the form object of a form, once at a time
function ew_ValidateForm(fobj) {
	var f = ew_Forms[fobj.id];
	if (!f || f.Validating) return true;
	f.Validating = true;
	try { return f.Validate(fobj); } finally { f.Validating = false; }
}
