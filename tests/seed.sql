-- The tests' rows: two templates; users, a local and an Active Directory group with different
-- members; access entries of each kind; a security administrator and a user who is not one.
DELETE FROM UserAccounts; DELETE FROM SecurityGroups; DELETE FROM SecurityGroupsMembership;
DELETE FROM PasswordListTemplates; DELETE FROM PasswordListTemplatesACL;
DELETE FROM SecurityAdministrators; DELETE FROM GridSettings; DELETE FROM DebugInfo;
INSERT INTO UserAccounts VALUES ('admin', 'Alice', 'Admin', 0), ('plain', 'Paul', 'Plain', 0),
    ('bob', 'Bob', 'Brown', 0), ('carol', 'Carol', 'Clark', 1), ('dave', 'Dave', 'Dunn', 0), ('erin', 'Erin', 'Evans', 0),
    ('u1', 'User', '01', 0), ('u2', 'User', '02', 0), ('u3', 'User', '03', 0), ('u4', 'User', '04', 0),
    ('u5', 'User', '05', 0), ('u6', 'User', '06', 0), ('u7', 'User', '07', 0), ('u8', 'User', '08', 0);
INSERT INTO SecurityGroups VALUES (1, 'Local Team', 0, 0), (2, 'AD Ops', 1, 0);
INSERT INTO SecurityGroupsMembership VALUES (1, 'bob'), (1, 'dave'), (2, 'erin');
INSERT INTO PasswordListTemplates VALUES (1, 'Servers', 'server.png'), (2, 'Network', '');
INSERT INTO PasswordListTemplatesACL VALUES (1, 1, 'bob', NULL, 'V', 1), (2, 1, NULL, 1, 'M', 0), (3, 1, NULL, 2, 'A', 1),
    (4, 1, 'carol', NULL, 'V', 1), (5, 1, 'u1', NULL, 'V', 1), (6, 1, 'u2', NULL, 'V', 1), (7, 1, 'u3', NULL, 'V', 1),
    (8, 1, 'u4', NULL, 'V', 1), (9, 1, 'u5', NULL, 'V', 1), (10, 1, 'u6', NULL, 'V', 1), (11, 1, 'u7', NULL, 'V', 1),
    (12, 1, 'u8', NULL, 'V', 1), (13, 2, 'dave', NULL, 'A', 1);
INSERT INTO SecurityAdministrators VALUES ('admin', 'PS Password List Templates');
