// CreateIEFlash writes Internet Explorer's Flash object for the call that Flasher.RenderForIE renders.
function CreateIEFlash(id, file, width, height, bgcolor, play, loop, quality, menu) {
	var s = "<object classid='clsid:D27CDB6E-AE6D-11cf-96B8-444553540000' id='" + id + "' width='" + width + "' height='" + height + "'>";
	s += "<param name='movie' value='" + file + "' />";
	if (bgcolor != '') s += "<param name='bgcolor' value='" + bgcolor + "' />";
	s += "<param name='play' value='" + play + "' />";
	s += "<param name='loop' value='" + loop + "' />";
	s += "<param name='quality' value='" + quality + "' />";
	s += "<param name='menu' value='" + menu + "' />";
	document.write(s + "</object>");
}
