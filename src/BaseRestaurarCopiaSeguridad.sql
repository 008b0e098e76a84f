CREATE TABLE opciones (idioma TEXT);
CREATE TABLE empleados (codigo TEXT, nombre TEXT, apellidos TEXT, imagen TEXT, color INT, codigocliente TEXT, clave TEXT, baja BOOLEAN DEFAULT 0);
CREATE TABLE dimensiones (disco TEXT, procesador TEXT, ancho INT, alto INT);
CREATE TABLE colores (disco TEXT, procesador TEXT, formulario TEXT, fondo INT, boton INT, letra INT, zoom1 INT, zoom2 INT, zoom3 INT, zoom4 INT);
CREATE TABLE traducciones (idioma TEXT, texto TEXT, traduccion TEXT);
