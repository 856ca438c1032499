-- Sample data: two domains (HQ the default), domain users, local login accounts
-- (localadmin: Local#Pass1; newstaff: Staff#Pass1, who must change it) and two users sharing a principal name.
INSERT INTO SystemSettings VALUES ('9.9.1', 'Secure Login', 'Sign in with SafeNet', 'dialog_logo.png', '', '#2b3e50', '#1f6fb2',
    15, 1, 5, 1, 0, 1, 0, 0, 0, 0);

INSERT INTO ADDomains (ADDomainNetBIOS, ADDomainLDAP, FQDN, LDAP, DefaultDomain) VALUES
    ('BRANCH', 'DC=branch,DC=example,DC=local', 'branch.example.local', 1, 0),
    ('HQ', 'DC=hq,DC=example,DC=local', 'hq.example.local', 1, 1);

INSERT INTO Users (UserID, UserPrincipalName, LocalLoginAccount, Password, SafeNetUserName, ResetPasswordFirstLogon) VALUES
    ('HQ\alice', 'alice@example.com', 0, '', 'alice', 0),
    ('BRANCH\bob', 'bob@example.com', 0, '', 'bob', 0),
    ('HQ\sam', 'sam@example.com', 0, '', 'sam', 0),
    ('BRANCH\sam', 'sam@example.com', 0, '', 'sam', 0),
    ('localadmin', '', 1, '4a6e7f29ad283e9cab957627b302c0a8ce07209e8c57b23c165d5de7e0abd21b', 'localadmin', 0),
    ('newstaff', '', 1, 'd3ac617ac7d56b8d24d672b457b26f8e7a02dd7db6e04d5bfcd8640f8d574a82', 'newstaff', 1);
