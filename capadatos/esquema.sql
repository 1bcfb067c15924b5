CREATE TABLE cat_listaPrecio(id_catalogo INT, lista TEXT, valor REAL);
CREATE TABLE gen_parametro(parametro TEXT, seccion TEXT, valor TEXT);
CREATE TABLE seg_usuario(id INTEGER PRIMARY KEY, usuario TEXT, id_perfil INT, empresa TEXT, uid TEXT);
INSERT INTO seg_usuario VALUES(1, 'Superadministrador', 0, '01', '');
CREATE TABLE gen_archivo(idobjeto INT, archivo TEXT, archivoBinario BLOB, descripcion TEXT, archivo_codigo TEXT, tabla TEXT, id_usuario INT);
CREATE TABLE gen_firma(id INTEGER PRIMARY KEY, idobjeto INT, tabla TEXT, nombre TEXT, id_usuario INT);
CREATE TABLE ort_programacion(id_reporteTecnico INT, [id_documento.ot] INT);
CREATE TABLE doc_evaluacion(id INTEGER PRIMARY KEY, id_documento INT, descripcion TEXT, obligatoria INT);
CREATE TABLE doc_evaluacionRespuesta(id_evaluacion INT, id_documento INT, respuesta TEXT, id_usuario INT);
