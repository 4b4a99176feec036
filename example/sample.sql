-- A small cafe (shop 1, two computers) and a kiosk (shop 2) over two days.
INSERT INTO programproperty VALUES ('#,##0.00');
INSERT INTO shop_data VALUES (1, 'Riverside Cafe', 7), (2, 'Hilltop Kiosk', 10);
INSERT INTO computername VALUES (1, 'POS 1', 1), (2, 'POS 2', 1), (3, 'Kiosk', 2);
INSERT INTO staffs VALUES (1, 'Anna'), (2, 'Ben');
INSERT INTO paytype VALUES (1, 'Cash', 1), (2, 'Credit Card', 1), (3, 'Voucher', 0);
INSERT INTO poslanguage VALUES (2, 1, 'Cierre del dia'), (2, 2, 'Fecha de sesion'), (2, 3, 'Impreso por'), (2, 4, 'Fecha de impresion'),
  (2, 5, 'Venta'), (2, 6, 'Solo stock'), (2, 7, 'Venta y solo stock'), (2, 8, 'Total'), (2, 9, 'IVA'), (2, 10, 'Pago'),
  (2, 11, 'Venta por producto'), (2, 12, 'Solo stock por producto');
INSERT INTO productgroup VALUES (1, 'Drinks'), (2, 'Food'), (3, 'Supplies');
INSERT INTO productdept VALUES (1, 1, 'Coffee'), (2, 1, 'Tea'), (3, 2, 'Bakery'), (4, 3, 'Packaging'), (5, 3, 'Cleaning');
INSERT INTO products VALUES (1, 'Espresso', 1, 0), (2, 'Latte', 1, 0), (3, 'Green Tea', 2, 0), (4, 'Croissant', 3, 0),
  (5, 'Paper Cup', 4, 1), (6, 'Napkins', 4, 1), (7, 'Detergent', 5, 1);
-- POS 2's session of 2 December is still open.
INSERT INTO session VALUES (1, 1, 1, '2026-12-01', '2026-12-01 08:00', '2026-12-01 17:00', 1), (1, 2, 1, '2026-12-01', '2026-12-01 09:00', '2026-12-01 18:00', 2),
  (2, 1, 1, '2026-12-02', '2026-12-02 08:00', '2026-12-02 16:30', 1), (2, 2, 1, '2026-12-02', '2026-12-02 09:00', NULL, 2),
  (1, 3, 2, '2026-12-01', '2026-12-01 10:00', '2026-12-01 14:00', 2);
-- Transaction 2 of POS 1 is void (status 0).
INSERT INTO ordertransaction VALUES (1, 1, 1, 1, '2026-12-01', 2), (2, 1, 1, 1, '2026-12-01', 0), (1, 2, 1, 1, '2026-12-01', 2),
  (3, 1, 1, 2, '2026-12-02', 2), (2, 2, 1, 2, '2026-12-02', 2), (1, 3, 2, 1, '2026-12-01', 2);
INSERT INTO orderdetail VALUES (1, 1, 1, 1, 2, 6.00), (2, 1, 1, 4, 1, 2.50), (3, 1, 1, 5, 10, 1.00), (4, 1, 2, 2, 1, 3.50),
  (1, 2, 1, 2, 2, 7.00), (2, 2, 1, 3, 1, 2.00), (3, 2, 1, 7, 1, 4.00),
  (5, 1, 3, 1, 1, 3.00), (6, 1, 3, 6, 5, 1.50), (4, 2, 2, 4, 2, 5.00), (1, 3, 1, 1, 1, 3.00);
INSERT INTO orderpaydetail VALUES (1, 1, 1, 1, 9.50), (2, 1, 2, 1, 3.50), (1, 2, 1, 2, 9.00), (2, 2, 1, 3, 4.00),
  (3, 1, 3, 1, 4.50), (3, 2, 2, 1, 5.00), (1, 3, 1, 1, 3.00);
