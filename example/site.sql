-- The example site: company SKI (Ski370 access control, season 2025/26, ticket SKI1 = adult day pass) and its domain 1; its DAZ is
-- server sd370host, database SD370 (filled by site.sd370.sql).
INSERT INTO Company VALUES ('SKI', NULL);
INSERT INTO CompanyOption VALUES ('SKI', 'SCDCompany');
INSERT INTO Season VALUES ('2025-12-01', '2026-04-30');
INSERT INTO Ticket VALUES ('SKI', 'SKI', 1, 'ADULT', 'SKI', 'DAY', 'SKI', 'SKIPASS', 'SKI');
INSERT INTO local.ACSkiDomain VALUES (1, 10, 'Alpha', NULL, NULL);
INSERT INTO local.ACSkiCompany (SDCompanyCode, GCompanyCode, WebServerName, DAZServer, DAZDatabase) VALUES (10, 'SKI', 'web.example', 'sd370host', 'SD370');
