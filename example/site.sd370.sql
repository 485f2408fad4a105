-- The example site's SD370: domain 1 as in the local data, and two cash desks of that domain.
INSERT INTO ACSkiDomain VALUES (1, 10, 'Alpha', NULL, NULL);
INSERT INTO GGR VALUES (1, 'Main entrance'), (2, 'Valley station');
INSERT INTO GKI VALUES (1, 1, 1, 1, 0), (2, 2, 2, 1, 0);
