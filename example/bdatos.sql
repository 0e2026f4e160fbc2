-- Base de datos a combinar de ejemplo (la que nombra config.ini).
CREATE TABLE clientes (nombre TEXT, ciudad TEXT);
INSERT INTO clientes VALUES ('Marta', 'Oaxaca'), ('Luis', 'Merida');
CREATE TABLE pedidos (articulo TEXT, cantidad INTEGER, orden INTEGER);
INSERT INTO pedidos VALUES ('Papel', 5, 2), ('Lapices', 12, 1), ('Tinta', 3, 3);
