DELETE FROM PasswordLists; DELETE FROM PasswordListsACL; DELETE FROM Auditing;
INSERT INTO PasswordLists VALUES (1, 'Servers', 1), (2, 'Desktops', 0);
INSERT INTO PasswordListsACL VALUES (1, 1, 'User Account', 'u1', NULL, '2027-03-04 05:06:00'),
  (2, 2, 'Local Security Group', NULL, 7, NULL), (3, 2, 'Active Directory Security Group', NULL, 9, '2027-01-01 00:00:00'),
  (4, 2, 'User Account', 'u2', NULL, '2027-01-01 00:00:00');
