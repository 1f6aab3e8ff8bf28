-- Tables of SNM.db3, created by modMain.CreateDatabase when the database holds none yet.
-- Colours are signed ARGB integers as text; fonts are the text that modMain.MakeFont reads.
CREATE TABLE PrimeFolders (
    FolderId INTEGER PRIMARY KEY,
    FolderType INTEGER NOT NULL,
    FolderName TEXT,
    ForeColor TEXT,
    BackColor TEXT,
    FolderFont TEXT,
    ColPos INTEGER NOT NULL,
    RowPos INTEGER NOT NULL
);

CREATE TABLE Bookmarks (
    ID INTEGER PRIMARY KEY,
    ParentID INTEGER NOT NULL DEFAULT 0,
    PrimeId INTEGER NOT NULL DEFAULT 0,
    Type INTEGER NOT NULL,
    Title TEXT,
    URL TEXT,
    FavURL TEXT,
    FavIcon BLOB,
    TagID INTEGER,
    Locked INTEGER,
    UserOrder INTEGER
);

-- System folders (FolderType 0): the search categories at cell (0,0), Read Later (FolderId 3)
-- and the folder that opened pages are filed in (FolderId 4).
INSERT INTO PrimeFolders VALUES (1, 0, 'Search', '-16777216', '-6697729', '[Name=Arial,Size=8.25,Bold=True,Italics=False,Underline=False,Strikethrough=False]', 0, 0);
INSERT INTO PrimeFolders VALUES (3, 0, 'Read Later', '-16777216', '-13312', '[Name=Arial,Size=8.25,Bold=True,Italics=False,Underline=False,Strikethrough=False]', 1, 0);
INSERT INTO PrimeFolders VALUES (4, 0, 'Opened', '-16777216', '-3342388', '[Name=Arial,Size=8.25,Bold=True,Italics=False,Underline=False,Strikethrough=False]', 2, 0);

-- Search categories of frmMain.DoSearch: each child URL has TEST where the query goes.
INSERT INTO Bookmarks (ID, ParentID, PrimeId, Type, Title, Locked, UserOrder) VALUES (1, 0, 1, 2, 'Search', 1, 10);
INSERT INTO Bookmarks (ID, ParentID, PrimeId, Type, Title, Locked, UserOrder) VALUES (2, 0, 1, 2, 'Shop', 1, 30);
INSERT INTO Bookmarks (ID, ParentID, PrimeId, Type, Title, Locked, UserOrder) VALUES (3, 0, 1, 2, 'Social', 1, 50);
INSERT INTO Bookmarks (ID, ParentID, PrimeId, Type, Title, Locked, UserOrder) VALUES (4, 0, 1, 2, 'Wiki', 1, 70);
INSERT INTO Bookmarks (ParentID, PrimeId, Type, Title, URL, Locked, UserOrder) VALUES (1, 0, 1, 'DuckDuckGo', 'https://duckduckgo.com/?q=TEST', 0, 10);
INSERT INTO Bookmarks (ParentID, PrimeId, Type, Title, URL, Locked, UserOrder) VALUES (1, 0, 1, 'Bing', 'https://www.bing.com/search?q=TEST', 0, 30);
INSERT INTO Bookmarks (ParentID, PrimeId, Type, Title, URL, Locked, UserOrder) VALUES (2, 0, 1, 'eBay', 'https://www.ebay.com/sch/i.html?_nkw=TEST', 0, 10);
INSERT INTO Bookmarks (ParentID, PrimeId, Type, Title, URL, Locked, UserOrder) VALUES (3, 0, 1, 'Reddit', 'https://www.reddit.com/search/?q=TEST', 0, 10);
INSERT INTO Bookmarks (ParentID, PrimeId, Type, Title, URL, Locked, UserOrder) VALUES (4, 0, 1, 'Wikipedia', 'https://en.wikipedia.org/w/index.php?search=TEST', 0, 10);
