-- Sample rows for trying the page and for the tests: replaces every row of the tables.
-- Staff role 2 may use inventories 1 and 2; dates are set around today.
TRUNCATE shops; TRUNCATE staffroleshop; TRUNCATE documenttype; TRUNCATE documenttypeshop;
TRUNCATE vendorgroup; TRUNCATE vendors; TRUNCATE document;
INSERT INTO shops VALUES (1, 'Main Store'), (2, 'Branch Store'), (3, 'Other Store');
INSERT INTO staffroleshop VALUES (2, 1), (2, 2), (3, 3);
INSERT INTO documenttype VALUES (1, 'Purchase order', 0), (2, 'Goods receipt', 0), (39, 'Direct receipt', 0),
  (57, 'Receipt without vendor', 0), (63, 'Purchase request', 0), (10, 'Stock found', 1), (11, 'Stock lost', 2),
  (12, 'Damaged stock', 2);
INSERT INTO documenttypeshop SELECT documenttypeid, shopid FROM documenttype, shops WHERE NOT (documenttypeid = 39 AND shopid = 2);
INSERT INTO vendorgroup VALUES (1, 'Food', 1), (2, 'Tools', 2);
INSERT INTO vendors VALUES (1, 'Alpha Foods', 1, 1), (2, 'Beta Foods', 1, 2), (3, 'Gamma Tools', 2, 2), (4, 'Delta Tools', 2, 3);
SET @first = DATE_FORMAT(CURDATE() - INTERVAL 1 MONTH, '%Y-%m-01');
INSERT INTO document (shopid, documenttypeid, documentnumber, documentdate, documentstatus, vendorid, refdocumentid, documentnote) VALUES
  (1, 1, 'PO-001', @first, 1, 1, 0, 'first day'),
  (1, 1, 'PO-000', @first - INTERVAL 1 MINUTE, 1, 1, 0, 'day before'),
  (1, 1, 'PO-002', CURDATE() + INTERVAL 20 HOUR, 1, 2, 0, 'today'),
  (1, 1, 'PO-003', CURDATE() - INTERVAL 2 DAY, 2, 3, 0, 'approved'),
  (2, 1, 'PO-004', CURDATE() - INTERVAL 2 DAY, 1, 1, 0, 'branch'),
  (3, 1, 'PO-005', CURDATE() - INTERVAL 2 DAY, 1, 1, 0, 'other store'),
  (1, 1, 'PO-006', CURDATE() - INTERVAL 3 DAY, 3, 1, 0, 'partly received'),
  (1, 1, 'PO-007', CURDATE() - INTERVAL 3 DAY, 4, 1, 0, 'received'),
  (1, 1, 'PO-008', CURDATE() - INTERVAL 3 DAY, 99, 1, 0, 'cancelled'),
  (1, 1, 'PO-009', CURDATE() + INTERVAL 1 DAY, 1, 1, 0, 'tomorrow'),
  (1, 2, 'RO-001', CURDATE() - INTERVAL 1 DAY, 1, 3, 4, 'from PO-003'),
  (1, 39, 'DR-001', CURDATE() - INTERVAL 1 DAY, 1, 2, 0, 'direct'),
  (1, 57, 'NV-001', CURDATE() - INTERVAL 1 DAY, 1, 0, 0, 'no vendor'),
  (1, 63, 'PR-001', CURDATE() - INTERVAL 1 DAY, 2, 0, 0, 'approved request'),
  (1, 63, 'PR-002', CURDATE() - INTERVAL 1 DAY, 3, 0, 0, 'partly ordered'),
  (1, 63, 'PR-003', CURDATE() - INTERVAL 1 DAY, 1, 0, 0, 'working request'),
  (1, 63, 'PR-004', CURDATE() - INTERVAL 1 DAY, 4, 0, 0, 'ordered'),
  (1, 10, 'AA-001', CURDATE() - INTERVAL 1 DAY, 1, 0, 0, 'found'),
  (1, 11, 'AR-001', CURDATE() - INTERVAL 1 DAY, 1, 0, 0, 'lost');
INSERT INTO document (shopid, documenttypeid, documentnumber, documentdate, documentstatus)
  SELECT 1, 12, CONCAT('DM-', LPAD(seq, 3, '0')), CURDATE() - INTERVAL 1 DAY, 1 FROM seq_1_to_60;
