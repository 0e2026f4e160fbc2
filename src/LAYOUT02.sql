-- Esquema de LAYOUT02.mdb: configuracion de combinacion por clave de documento.
CREATE TABLE documento (
    documento_id INTEGER PRIMARY KEY,
    documento_nombre TEXT,
    documento_tabla TEXT,
    documento_detalleTabla TEXT,
    documento_detalleCampos TEXT,
    documento_detalleLinea INTEGER,
    documento_detalleOrdenar TEXT,
    documento_campoReNomArch TEXT
);

CREATE TABLE plantilla (
    plantilla_cve TEXT PRIMARY KEY,
    plantilla_rutaOrigen TEXT,
    plantilla_Plantilla TEXT,
    plantilla_rutaDestino TEXT,
    plantilla_documento_id INTEGER REFERENCES documento (documento_id)
);
