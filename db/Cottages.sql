CREATE TABLE Rooms (
    Room nvarchar(10) NOT NULL PRIMARY KEY,
    BedCode nvarchar(50) NULL,
    Jacuzzi bit NOT NULL,
    [Private Access] bit NOT NULL,
    Fireplace bit NOT NULL
);
INSERT INTO Rooms (Room, BedCode, Jacuzzi, [Private Access], Fireplace) VALUES
    ('Bluebell', 'Q', 1, 0, 1),
    ('Heather', 'K', 0, 1, 1),
    ('Primrose', 'DD', 0, 0, 0),
    ('Thistle', NULL, 1, 1, 0);
