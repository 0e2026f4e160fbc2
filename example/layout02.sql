-- Filas de ejemplo para LAYOUT02.mdb: dos claves sobre la misma plantilla y los mismos datos.
INSERT INTO documento VALUES (1, 'Pedido', 'clientes', 'pedidos', 'articulo, cantidad', 2, 'orden', 'nombre');
INSERT INTO documento VALUES (2, 'Saludo', 'clientes', NULL, NULL, NULL, NULL, 'ciudad');
INSERT INTO plantilla VALUES ('PEDIDO', 'plantillas/', 'pedido.doc', 'procesados/', 1);
INSERT INTO plantilla VALUES ('SALUDO', 'plantillas/', 'pedido.doc', 'procesados/', 2);
