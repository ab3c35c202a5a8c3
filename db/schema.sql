CREATE TABLE IF NOT EXISTS PasswordLists (
    PasswordListID integer PRIMARY KEY,
    Folder boolean NOT NULL
);
