-- The example's sale: transaction 101 of computer 1, to be paid 350 baht by card.
REPLACE INTO PayType (TypeID, DisplayName, IsVAT, PayTypeFunction) VALUES
  (1, 'Cash', 1, 0), (20, 'TSC Purse', 1, 1), (21, 'TSC Coupon', 0, 0), (22, 'TSC Point', 0, 0);
REPLACE INTO OrderTransactionFront VALUES (101, 1, '2026-12-16');
DELETE FROM Session WHERE ComputerID = 1 AND SessionDate = '2026-12-16';
INSERT INTO Session (ComputerID, SessionDate) VALUES (1, '2026-12-16');
DELETE FROM TSC_PaymentTransaction WHERE TransactionID = 101 AND ComputerID = 1;
DELETE FROM TSC_VoidTransaction WHERE TransactionID = 101 AND ComputerID = 1;
DELETE FROM TSC_RedeemCouponDetail WHERE TransactionID = 101 AND ComputerID = 1;
DELETE FROM TSC_RedeemPointDetail WHERE TransactionID = 101 AND ComputerID = 1;
REPLACE INTO TSC_IssueCouponDetail VALUES (101, 1, 1, 'Free Cake', '2027/03/31', 1, 1);
REPLACE INTO TSC_IssuePointDetail VALUES (101, 1, 1, 35, 35);
REPLACE INTO TSC_TransactionFooter VALUES (101, 1, 0, 'Thank you');
