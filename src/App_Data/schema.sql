CREATE TABLE PasswordLists (PasswordListID INTEGER PRIMARY KEY, PasswordList TEXT, TimeBasedAccessRequired BOOLEAN);
CREATE TABLE PasswordListsACL (ID INTEGER PRIMARY KEY, PasswordListID INTEGER, MemberType TEXT, UserID TEXT, SecurityGroupID INTEGER, ExpiryDate DATETIME);
CREATE TABLE Auditing (ID INTEGER PRIMARY KEY, DateTime DATETIME, UserID TEXT, PasswordListID INTEGER, Activity TEXT, Description TEXT);
