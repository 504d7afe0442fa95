-- Test data: loaded by tests/run into a fresh database after the schema.
-- CLERK1 / secret is a Clerk of company KL; BOSS1 / boss is an Admin whose Special is 1.
INSERT INTO UserMast (UserID, UserName, UserDept, UserLevel, Special, CompCode) VALUES
('CLERK1', 'Clerk One', '5ebe2294ecd0e0f08eab7690d2a6ee69', 'Clerk', 0, 'KL'),
('BOSS1', 'Boss One', 'ceb8447cc4ab78d2ec34cd9f11e4bed2', 'Admin', 1, 'KL');
INSERT INTO CompMast VALUES ('JB'), ('KL'), ('PG');
INSERT INTO LoanTypeMast VALUES ('HP'), ('PL');
INSERT INTO AdvertiseMast VALUES ('NEWS'), ('TV');
INSERT INTO LoanGroupMast VALUES ('ACTIVE'), ('CLOSED');
INSERT INTO CampanyCategory VALUES ('GOV'), ('PRIV');
INSERT INTO CustRaceMast VALUES ('CHI'), ('MAL');
INSERT INTO AreaMast VALUES ('A01'), ('A02');
INSERT INTO CustMast (CustID, CustName, CustNickName, CustNIC, CustAdd1, CustAdd2, CustAdd3, CustTel1, CustTel2, CustHP1, CustHP2, Pic1, TrxDate, TotLoan, TotLoanBal) VALUES
('C001', 'Tan Ah Kow', 'Kow', '800101-01-1234', '1 Jalan Satu', 'Taman Dua', 'Kuala Lumpur', '03-1111', '03-2222', '012-333', NULL, 'D:\LoanPhoto\c001.jpg', '2026-11-02', 13500, 12345.5),
('C002', 'Lim Mei Ling', 'Ling', '820202-02-2222', '2 Jalan Dua', NULL, NULL, NULL, NULL, NULL, NULL, NULL, '2026-11-03', 0, 0);
INSERT INTO CustMast (CustID, CustName, CustNIC, TrxDate, TotLoan, TotLoanBal) VALUES
('C101', 'Lee Ali', '900101-01-0001', '2026-10-01', 1000, 500), ('C102', 'Lee Bala', '900101-01-0002', '2026-10-01', 1000, 500),
('C103', 'Lee Chong', '900101-01-0003', '2026-10-01', 1000, 500), ('C104', 'Lee Devi', '900101-01-0004', '2026-10-01', 1000, 500),
('C105', 'Lee Eng', '900101-01-0005', '2026-10-01', 1000, 500), ('C106', 'Lee Fatimah', '900101-01-0006', '2026-10-01', 1000, 500),
('C107', 'Lee Gopal', '900101-01-0007', '2026-10-01', 1000, 500), ('C108', 'Lee Hock', '900101-01-0008', '2026-10-01', 1000, 500),
('C109', 'Lee Ismail', '900101-01-0009', '2026-10-01', 1000, 500), ('C110', 'Lee Jaya', '900101-01-0010', '2026-10-01', 1000, 500),
('C111', 'Lee Kumar', '900101-01-0011', '2026-10-01', 1000, 500), ('C112', 'Lee Lina', '900101-01-0012', '2026-10-01', 1000, 500);
-- 41 customers named Yap 1 to Yap 41: three pages of 20.
WITH n(i) AS (SELECT 1 UNION ALL SELECT i + 1 FROM n WHERE i < 41)
INSERT INTO CustMast (CustID, CustName, TrxDate, TotLoan, TotLoanBal) SELECT 'C2' || i, 'Yap ' || i, '2026-10-01', 0, 0 FROM n;
INSERT INTO LoanMast (LoanID, CustID, CompCode, TrxDate, LoanAmt, PayOutAmt, LoanAmt2, LoanBal, LoanTerm, LoanTypeID, Memo1, Memo2, Memo3, Memo4, Memo5, LoanGroupID, OldLoanCode) VALUES
('L001', 'C001', 'KL', '2026-11-02', 10000, 9500, 11000.5, 8345.5, 12, 'PL', 'first memo', 'm2', 'm3', 'm4', 'm5', 'ACTIVE', 'OLD1'),
('L002', 'C001', 'PG', '2026-11-20', 3500, 3400, 3600, 4000, 6, 'HP', 'second loan', NULL, NULL, NULL, NULL, 'ACTIVE', 'OLD2');
INSERT INTO SchMast (SchID, LoanID, DueDate, PayableAmt, Payment) VALUES
(1, 'L001', '2026-12-02', 900, 900), (2, 'L001', '2027-01-02', 900, 0), (1, 'L002', '2026-12-20', 650, 0);
INSERT INTO PaymentMast (PayID, SchID, LoanID, CustID, PayDate, PayAmt) VALUES ('P001', 1, 'L001', 'C001', '2026-12-01', 900);
INSERT INTO RefererMast VALUES
('C001', 'Ahmad', '700101-01-1111', 'A111', 'Brother', 'ABC Sdn Bhd', 'Trading', 'Clerk', 2500, 'Lot 1', 'Jalan Tiga', 'Ipoh', '05-111', '05-112', '019-111'),
('C001', 'Bakar', '710101-01-2222', 'B222', 'Friend', 'XYZ Bhd', 'Retail', 'Manager', 5000, 'Lot 2', NULL, NULL, '05-221', NULL, '019-222');
