// Client functions that the controls' markup calls.

// Shows the box ("bocadillo") with the given html beside the pointer.
function s_mostrarBocadillo(e, html) {
    var caja = document.getElementById('bocadillo');
    if (!caja) {
        caja = document.createElement('div');
        caja.id = 'bocadillo';
        caja.style.cssText = 'position:absolute;background:#ffffe1;border:1px solid #888;padding:4px';
        document.body.appendChild(caja);
    }
    caja.innerHTML = html;
    caja.style.left = (e.pageX + 10) + 'px';
    caja.style.top = (e.pageY + 10) + 'px';
    caja.style.display = 'block';
}

// Hides the box that s_mostrarBocadillo shows.
function ocultar_bocadillo() {
    var caja = document.getElementById('bocadillo');
    if (caja) caja.style.display = 'none';
}

// Ticks or unticks the box of each of the grid's filas rows as the header's box chk is.
function habilitarTodos(chk, grilla, filas) {
    var tabla = document.getElementById(grilla);
    for (var i = 1; i <= filas; i++) {
        tabla.rows[i].getElementsByTagName('input')[0].checked = chk.checked;
    }
}
