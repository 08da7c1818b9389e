-- Starting data: the site settings, the default site, the e-mail types and one administrator
-- (the account web.config's WindowsSignInAccount signs in as).
INSERT INTO SystemSettings (CultureInfo, InactivityTimeout, ThemeColour) VALUES ('en-US', 20, '#336699');
INSERT INTO Sites (SiteID, SiteLocation) VALUES (0, 'Internal');
INSERT INTO EmailTypes (EmailType, Enabled) VALUES ('User Account Disabled', 0), ('User Account Enabled', 0), ('Password Reset Recommended', 1);
INSERT INTO UserAccounts (UserID, FirstName, Surname, EmailAddress, Enabled) VALUES ('CORP\admin', 'Security', 'Administrator', 'admin@corp.local', 1);
INSERT INTO SecurityAdministrators (Role, UserID) VALUES ('PS Security Groups', 'CORP\admin');
