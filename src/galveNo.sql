-- galveNo.mdb schema (SQLite file standing in for the Access database); made beside galveNo.exe by the build.
CREATE TABLE TEMP_CSVDE (ymd TEXT, DN TEXT, objectClass TEXT, whenCreated TEXT, whenChanged TEXT, name TEXT, cn TEXT,
  description TEXT, displayName TEXT, sAMAccountName TEXT, lastLogonTimestamp TEXT, ou TEXT, info TEXT, mail TEXT,
  memberOf TEXT, member TEXT, sn TEXT, title TEXT, givenName TEXT, department TEXT, company TEXT,
  userPrincipalName TEXT, mDBOverQuotaLimit TEXT, extensionAttribute1 TEXT);
CREATE TABLE tmp_user (ymd TEXT, AccountName TEXT, displayName TEXT, lastLogonTimestamp TEXT, lastLogonymd TEXT,
  mail TEXT, memberOf TEXT, sn TEXT, title TEXT, department TEXT, company TEXT, userPrincipalName TEXT,
  extensionAttribute1 TEXT, OU TEXT, displayNamesp TEXT);
CREATE TABLE tmp_usergroup (ymd TEXT, AccountName TEXT, groupName TEXT);
CREATE TABLE tmp_group (ymd TEXT, groupName TEXT, comment1 TEXT, comment2 TEXT, member TEXT);
CREATE TABLE tmp_computer (ymd TEXT, computerName TEXT, lastLogonTimestamp TEXT, lastLogonymd TEXT, OU TEXT);
CREATE TABLE m_user (ymd TEXT, AccountName TEXT, displayName TEXT, lastLogonTimestamp TEXT, lastLogonymd TEXT,
  mail TEXT, memberOf TEXT, sn TEXT, title TEXT, department TEXT, company TEXT, userPrincipalName TEXT,
  extensionAttribute1 TEXT, OU TEXT, displayNamesp TEXT, del_ymd TEXT);
CREATE TABLE m_usergroup (ymd TEXT, AccountName TEXT, groupName TEXT, del_ymd TEXT);
CREATE TABLE m_group (ymd TEXT, groupName TEXT, comment1 TEXT, comment2 TEXT, member TEXT, del_ymd TEXT);
CREATE TABLE m_computer (ymd TEXT, computerName TEXT, lastLogonTimestamp TEXT, lastLogonymd TEXT, OU TEXT, del_ymd TEXT);
