Scripts do instalador.
