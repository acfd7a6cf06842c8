CREATE TABLE BedTypes (
    BedCode varchar(10) PRIMARY KEY CHECK (BedCode <> ''),
    BedType varchar(50) NOT NULL CHECK (BedType <> ''),
    WeekendRate numeric(8, 2) NOT NULL
);
INSERT INTO BedTypes (BedCode, BedType, WeekendRate) VALUES
    ('Q', 'Queen', 99.00),
    ('D', 'Double', 89.00),
    ('T', 'Twin', 79.00),
    ('K', 'King', 119.00),
    ('S', 'Single', 59.00);
