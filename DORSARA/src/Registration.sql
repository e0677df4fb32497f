-- The registration database. Plain SQL that SQL Server and SQLite both run.
-- No row and no default here activates a registration.
CREATE TABLE Applications (
    applId int NOT NULL PRIMARY KEY,
    name nvarchar(100) NOT NULL
);

CREATE TABLE Registrations (
    applId int NOT NULL,
    computerCode nvarchar(200) NOT NULL,
    firstName nvarchar(50) NULL,
    lastName nvarchar(50) NULL,
    city nvarchar(50) NULL,
    state nvarchar(2) NULL,
    email nvarchar(100) NULL,
    DateActivated datetime NULL,
    ComputerCodeActive nvarchar(10) NULL,
    PRIMARY KEY (applId, computerCode)
);

CREATE TABLE state (
    id int NOT NULL PRIMARY KEY,
    code nvarchar(2) NOT NULL
);

INSERT INTO state (id, code) VALUES
    (1, 'AL'), (2, 'AK'), (3, 'AZ'), (4, 'AR'), (5, 'CA'), (6, 'CO'), (7, 'CT'), (8, 'DE'),
    (9, 'DC'), (10, 'FL'), (11, 'GA'), (12, 'HI'), (13, 'ID'), (14, 'IL'), (15, 'IN'), (16, 'IA'),
    (17, 'KS'), (18, 'KY'), (19, 'LA'), (20, 'ME'), (21, 'MD'), (22, 'MA'), (23, 'MI'), (24, 'MN'),
    (25, 'MS'), (26, 'MO'), (27, 'MT'), (28, 'NE'), (29, 'NV'), (30, 'NH'), (31, 'NJ'), (32, 'NM'),
    (33, 'NY'), (34, 'NC'), (35, 'ND'), (36, 'OH'), (37, 'OK'), (38, 'OR'), (39, 'PA'), (40, 'RI'),
    (41, 'SC'), (42, 'SD'), (43, 'TN'), (44, 'TX'), (45, 'UT'), (46, 'VT'), (47, 'VA'), (48, 'WA'),
    (49, 'WV'), (50, 'WI'), (51, 'WY');
