-- Sample data standing in for what the rest of the program would have entered.
INSERT INTO Users VALUES ('alice', 'Alice Admin', 'alice@example.com', 0), ('bob', 'Bob Builder', 'bob@example.com', 0),
  ('carol', 'Carol Clerk', '', 0), ('dave', 'Dave Remote', '', 2);
INSERT INTO SecurityGroups VALUES (1, 'Helpdesk', 0, 0), (2, 'Domain Admins', 1, 0);
INSERT INTO PasswordLists VALUES (1, 'Network Devices');
INSERT INTO PasswordListsACL VALUES (1, 'alice', 'A'), (1, 'bob', 'A'), (1, 'carol', 'V');
INSERT INTO Passwords VALUES (1, 1, 'Core Switch');
INSERT INTO PasswordsACL (PasswordACLID, PasswordID, UserID, SecurityGroupID, Permissions, AccessExpiresAt, AccessNotes) VALUES
  (1, 1, 'carol', NULL, 'V', '2030-06-15 14:30:00', 'Temporary access for the audit'), (2, 1, 'dave', NULL, 'V', NULL, ''),
  (3, 1, NULL, 1, 'M', NULL, ''), (4, 1, NULL, 2, 'V', NULL, '');
