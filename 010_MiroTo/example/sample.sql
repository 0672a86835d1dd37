-- Users anna, bert, carl and gone, hosts pc1, pc2 and oldpc; the properties Department (users) and
-- OperatingSystem (hosts); anna and gone in group Old, oldpc in host group OldHosts.
INSERT INTO tblUserDetails (UserName) VALUES ('anna');
INSERT INTO tblUserDetails (UserName) VALUES ('bert');
INSERT INTO tblUserDetails (UserName) VALUES ('carl');
INSERT INTO tblUserDetails (UserName) VALUES ('gone');
INSERT INTO tblHostDetails (HostName) VALUES ('pc1');
INSERT INTO tblHostDetails (HostName) VALUES ('pc2');
INSERT INTO tblHostDetails (HostName) VALUES ('oldpc');
INSERT INTO tblPropertiesList (PropertiesName, PropertiesType) VALUES ('Department', 'User');
INSERT INTO tblPropertiesList (PropertiesName, PropertiesType) VALUES ('OperatingSystem', 'Host');
INSERT INTO tblGroups (GroupName) VALUES ('Old');
INSERT INTO tblHostGroups (HostGroupName) VALUES ('OldHosts');
INSERT INTO tblUserNameGroup (UserName, GroupId) VALUES (1, 1);
INSERT INTO tblUserNameGroup (UserName, GroupId) VALUES (4, 1);
INSERT INTO tblUserNameHostGroup (HostName, HostGroupId) VALUES (3, 1);
