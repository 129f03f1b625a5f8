-- Tables of the meeting-room booking application. Install/Default.aspx runs this file
-- against an existing database, one GO-separated batch at a time; Admin/DB_Tool.aspx runs it
-- again, and then it makes only the tables and default rows that are missing.

IF NOT EXISTS (SELECT * FROM sysobjects WHERE name='book_category_area' AND type='U')
CREATE TABLE book_category_area (
    id int IDENTITY(1,1) PRIMARY KEY,
    areaname nvarchar(100) NOT NULL DEFAULT '',
    areavalue nvarchar(100) NOT NULL DEFAULT '',
    orderid int NOT NULL DEFAULT 0,
    isdefault int NOT NULL DEFAULT 0
)
GO

-- rooms, PCs and projectors (cattype 'room', 'pc', 'projector'); the has*/prev* flags are 0 or 1
IF NOT EXISTS (SELECT * FROM sysobjects WHERE name='book_categories' AND type='U')
CREATE TABLE book_categories (
    id int IDENTITY(1,1) PRIMARY KEY,
    catname nvarchar(100) NOT NULL DEFAULT '',
    cattype nvarchar(20) NOT NULL DEFAULT 'room',
    areaid int NOT NULL DEFAULT 0,
    orderid int NOT NULL DEFAULT 0,
    num int NOT NULL DEFAULT 0,
    isdelete int NOT NULL DEFAULT 0,
    allowroles nvarchar(500) NOT NULL DEFAULT 'All Roles',
    hasprojector int NOT NULL DEFAULT 0,
    haspc int NOT NULL DEFAULT 0,
    hastc int NOT NULL DEFAULT 0,
    hasvtc int NOT NULL DEFAULT 0,
    prev1 int NOT NULL DEFAULT 0,
    prev2 int NOT NULL DEFAULT 0
)
GO

-- process: 1 booked, 2 cancelled by the user, 3 changed by the user, 4 cancelled by an
-- administrator, 5 changed by an administrator; rec is '' for a single booking
IF NOT EXISTS (SELECT * FROM sysobjects WHERE name='book_booklist' AND type='U')
CREATE TABLE book_booklist (
    id int IDENTITY(1,1) PRIMARY KEY,
    username nvarchar(100) NULL,
    userid int NULL,
    createdate datetime NULL DEFAULT (getdate()),
    bookdate datetime NULL,
    begintime datetime NULL,
    endtime datetime NULL,
    contactname nvarchar(100) NULL,
    contactdept nvarchar(100) NULL,
    contacttel nvarchar(100) NULL,
    contactemail nvarchar(200) NULL,
    numbers nvarchar(50) NULL,
    intro nvarchar(500) NULL,
    roomname nvarchar(100) NULL,
    roomid int NULL,
    pcname nvarchar(100) NULL,
    pcid int NULL DEFAULT 0,
    projectorname nvarchar(100) NULL,
    projectorid int NULL DEFAULT 0,
    others1 nvarchar(500) NULL,
    others2 nvarchar(500) NULL,
    attend nvarchar(max) NULL,
    attendtext nvarchar(max) NULL,
    notice nvarchar(max) NULL,
    specialrequire nvarchar(max) NULL,
    cc nvarchar(max) NULL,
    process int NOT NULL DEFAULT 1,
    guid nvarchar(100) NULL,
    aid int NULL,
    seq int NOT NULL DEFAULT 0,
    lastupdate datetime NULL,
    updateuser nvarchar(100) NULL,
    mgr nvarchar(max) NOT NULL DEFAULT '',
    rec nvarchar(max) NOT NULL DEFAULT '',
    masterid int NULL,
    txt nvarchar(max) NULL
)
GO

IF NOT EXISTS (SELECT * FROM sysobjects WHERE name='book_schedular' AND type='U')
CREATE TABLE book_schedular (
    id int IDENTITY(1,1) PRIMARY KEY,
    uid int NOT NULL,
    title nvarchar(500) NULL,
    begintime datetime NULL,
    endtime datetime NULL,
    ispop int NOT NULL DEFAULT 0
)
GO

IF NOT EXISTS (SELECT * FROM sysobjects WHERE name='book_roomlayer' AND type='U')
CREATE TABLE book_roomlayer (
    aid int NOT NULL,
    json nvarchar(max) NULL
)
GO

-- isenable 0 disables the account; issec, ismgr and isstaff are 0 or 1
IF NOT EXISTS (SELECT * FROM sysobjects WHERE name='users_users' AND type='U')
CREATE TABLE users_users (
    uid int IDENTITY(1,1) PRIMARY KEY,
    username nvarchar(100) NOT NULL,
    password nvarchar(100) NOT NULL DEFAULT '',
    displayname nvarchar(100) NOT NULL DEFAULT '',
    email nvarchar(200) NOT NULL DEFAULT '',
    department nvarchar(100) NOT NULL DEFAULT '',
    oudept nvarchar(500) NULL,
    tel nvarchar(50) NOT NULL DEFAULT '',
    fax nvarchar(50) NOT NULL DEFAULT '',
    mobile nvarchar(50) NOT NULL DEFAULT '',
    office nvarchar(100) NOT NULL DEFAULT '',
    title nvarchar(100) NOT NULL DEFAULT '',
    staffcode nvarchar(50) NOT NULL DEFAULT '',
    company nvarchar(100) NOT NULL DEFAULT '',
    sex nvarchar(10) NOT NULL DEFAULT '',
    avtor nvarchar(200) NOT NULL DEFAULT '',
    intro nvarchar(max) NOT NULL DEFAULT '',
    status nvarchar(50) NOT NULL DEFAULT '',
    issec int NOT NULL DEFAULT 0,
    ismgr int NOT NULL DEFAULT 0,
    isstaff int NOT NULL DEFAULT 0,
    isenable int NOT NULL DEFAULT 1,
    aid int NULL
)
GO

IF NOT EXISTS (SELECT * FROM sysobjects WHERE name='users_usersinroles' AND type='U')
CREATE TABLE users_usersinroles (
    uid int NOT NULL,
    rolename nvarchar(50) NOT NULL
)
GO

IF NOT EXISTS (SELECT * FROM sysobjects WHERE name='users_dept' AND type='U')
CREATE TABLE users_dept (
    id int IDENTITY(1,1) PRIMARY KEY,
    catname nvarchar(100) NOT NULL DEFAULT '',
    orderid int NOT NULL DEFAULT 0
)
GO

-- display holds the six-digit password reset code
IF NOT EXISTS (SELECT * FROM sysobjects WHERE name='users_getpwd' AND type='U')
CREATE TABLE users_getpwd (
    uid int NOT NULL,
    display int NOT NULL,
    createdate datetime NOT NULL DEFAULT (getdate())
)
GO

IF NOT EXISTS (SELECT * FROM sysobjects WHERE name='dd_dept' AND type='U')
CREATE TABLE dd_dept (
    deptid int NOT NULL,
    deptname nvarchar(200) NOT NULL DEFAULT '',
    parentid int NOT NULL DEFAULT 0,
    fullpath nvarchar(1000) NOT NULL DEFAULT ''
)
GO

IF NOT EXISTS (SELECT * FROM sysobjects WHERE name='qywx_dept' AND type='U')
CREATE TABLE qywx_dept (
    deptid int NOT NULL,
    deptname nvarchar(200) NOT NULL DEFAULT '',
    parentid int NOT NULL DEFAULT 0,
    fullpath nvarchar(1000) NOT NULL DEFAULT ''
)
GO

IF NOT EXISTS (SELECT * FROM sysobjects WHERE name='locations' AND type='U')
CREATE TABLE locations (
    id int IDENTITY(1,1) PRIMARY KEY,
    lat nvarchar(50) NULL,
    lng nvarchar(50) NULL,
    uid int NULL,
    username nvarchar(100) NULL,
    address nvarchar(500) NULL,
    adddate datetime NULL
)
GO

-- No page adds rooms or resources: one default area with three rooms, a PC and a projector.
IF NOT EXISTS (SELECT * FROM book_category_area)
INSERT INTO book_category_area (areaname, areavalue, orderid, isdefault) VALUES (N'默认区域', N'默认区域', 1, 1)
GO

IF NOT EXISTS (SELECT * FROM book_categories)
BEGIN
INSERT INTO book_categories (catname, cattype, areaid, orderid, num, hasprojector, haspc, hastc, hasvtc, prev1, prev2)
VALUES (N'会议室A', 'room', 1, 1, 10, 1, 1, 0, 0, 1, 0)
INSERT INTO book_categories (catname, cattype, areaid, orderid, num, hasprojector, haspc, hastc, hasvtc, prev1, prev2)
VALUES (N'会议室B', 'room', 1, 2, 20, 1, 1, 1, 1, 1, 1)
INSERT INTO book_categories (catname, cattype, areaid, orderid, num) VALUES (N'会议室C', 'room', 1, 3, 6)
INSERT INTO book_categories (catname, cattype, areaid, orderid) VALUES (N'笔记本电脑', 'pc', 1, 4)
INSERT INTO book_categories (catname, cattype, areaid, orderid) VALUES (N'投影仪', 'projector', 1, 5)
END
GO
