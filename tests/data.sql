-- Two sales of shop 1 for the tests: sale 1/1 with lines, payments and history, sale 2/1 with none.
-- The page may hold two connections at once, so one that a request leaves open fails the requests after it.
ALTER USER 'pos'@'127.0.0.1' WITH MAX_USER_CONNECTIONS 2;
DELETE FROM ordertransaction; DELETE FROM orderdetail; DELETE FROM paydetail; DELETE FROM promotionhistory; DELETE FROM orderhistory;
INSERT INTO ordertransaction VALUES (1, 1, 1, 'R0001', 'T5', '2026-12-01'), (2, 1, 1, 'R0002', 'T6', '2026-12-02');
INSERT INTO orderdetail VALUES (1, 1, 1, 'Coffee', 45, 2, 10), (1, 1, 2, 'Cake', 60, 1, 0);
INSERT INTO paydetail VALUES (1, 1, 1, 'Cash', 100), (1, 1, 2, 'Credit Card', 40);
INSERT INTO promotionhistory VALUES
  (1, 1, 1, 25, 'P01', 'Somchai', '2026-12-01 10:00:00', 'Buy One Get One'),
  (1, 1, 1, 26, 'P02', 'Somchai', '2026-12-01 11:00:00', 'Happy Hour'),
  (2, 1, 1, 25, 'P03', 'Somchai', '2026-12-01 12:00:00', 'Other Shop Promo'),
  (1, 1, 1, 25, 'P04', 'Somchai', '2026-11-30 23:59:59', 'Day Before Promo');
INSERT INTO orderhistory VALUES
  (1, 1, 1, 'Coffee', 2, 45, 'Malee', '2026-12-01 09:00:00'),
  (1, 1, 2, 'Tea', 1, 30, 'Malee', '2026-12-01 09:05:00'),
  (1, 1, 3, 'Cake', 1, 60, 'Malee', '2026-12-01 09:10:00');
