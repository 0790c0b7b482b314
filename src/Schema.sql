-- Message tables and their stored procedures (T-SQL, batches split by GO lines).
-- Every _Load procedure returns the table's columns in order, then the joined guest's
-- GuestName, FistName and RoomNo, ordered by ID.
CREATE TABLE DATA_InHouse (
    ID int PRIMARY KEY,
    GuestName nvarchar(50),
    FistName nvarchar(50),
    RoomNo nvarchar(10)
)
GO
CREATE TABLE DATA_FOMessage (
    ID int IDENTITY(1,1) PRIMARY KEY,
    Parrent int,
    NgayThang datetime,
    InHouse int,
    MessageFrom nvarchar(100),
    MessageSubject nvarchar(255),
    Message nvarchar(2000),
    Comment nvarchar(1000),
    Status int,
    FlagType int,
    NguoiGui nvarchar(50),
    NgayNhan datetime,
    NguoiNhan nvarchar(50)
)
GO
CREATE PROCEDURE DATA_FOMessage_Load @mvarID int
AS
SELECT M.ID, Parrent, NgayThang, InHouse, MessageFrom, MessageSubject, Message, Comment, Status, FlagType, NguoiGui, NgayNhan, NguoiNhan,
 H.GuestName, H.FistName, H.RoomNo
FROM DATA_FOMessage M LEFT JOIN DATA_InHouse H ON H.ID = M.InHouse
WHERE M.ID = @mvarID
ORDER BY M.ID;
GO
CREATE PROCEDURE DATA_FOMessage_Insert @mvarID int OUTPUT, @mvarParrent int, @mvarNgayThang datetime, @mvarInHouse int, @mvarMessageFrom nvarchar(100), @mvarMessageSubject nvarchar(255), @mvarMessage nvarchar(2000), @mvarComment nvarchar(1000), @mvarStatus int, @mvarFlagType int, @mvarNguoiGui nvarchar(50), @mvarNgayNhan datetime, @mvarNguoiNhan nvarchar(50)
AS
INSERT INTO DATA_FOMessage (Parrent, NgayThang, InHouse, MessageFrom, MessageSubject, Message, Comment, Status, FlagType, NguoiGui, NgayNhan, NguoiNhan)
VALUES (@mvarParrent, @mvarNgayThang, @mvarInHouse, @mvarMessageFrom, @mvarMessageSubject, @mvarMessage, @mvarComment, @mvarStatus, @mvarFlagType, @mvarNguoiGui, @mvarNgayNhan, @mvarNguoiNhan);
SET @mvarID = SCOPE_IDENTITY();
GO
CREATE PROCEDURE DATA_FOMessage_Update @mvarID int, @mvarParrent int, @mvarNgayThang datetime, @mvarInHouse int, @mvarMessageFrom nvarchar(100), @mvarMessageSubject nvarchar(255), @mvarMessage nvarchar(2000), @mvarComment nvarchar(1000), @mvarStatus int, @mvarFlagType int, @mvarNguoiGui nvarchar(50), @mvarNgayNhan datetime, @mvarNguoiNhan nvarchar(50)
AS
UPDATE DATA_FOMessage SET Parrent = @mvarParrent, NgayThang = @mvarNgayThang, InHouse = @mvarInHouse, MessageFrom = @mvarMessageFrom, MessageSubject = @mvarMessageSubject, Message = @mvarMessage, Comment = @mvarComment, Status = @mvarStatus, FlagType = @mvarFlagType, NguoiGui = @mvarNguoiGui, NgayNhan = @mvarNgayNhan, NguoiNhan = @mvarNguoiNhan
WHERE ID = @mvarID;
GO
CREATE PROCEDURE DATA_FOMessage_Delete @mvarID int
AS
DELETE FROM DATA_FOMessage WHERE ID = @mvarID;
GO
CREATE PROCEDURE DATA_FOMessage_Load_All
AS
SELECT M.ID, Parrent, NgayThang, InHouse, MessageFrom, MessageSubject, Message, Comment, Status, FlagType, NguoiGui, NgayNhan, NguoiNhan,
 H.GuestName, H.FistName, H.RoomNo
FROM DATA_FOMessage M LEFT JOIN DATA_InHouse H ON H.ID = M.InHouse
ORDER BY M.ID;
GO
CREATE PROCEDURE DATA_FOMessage_Load_ByNgayThang @mvarNgayDau datetime, @mvarNgayCuoi datetime
AS
SELECT M.ID, Parrent, NgayThang, InHouse, MessageFrom, MessageSubject, Message, Comment, Status, FlagType, NguoiGui, NgayNhan, NguoiNhan,
 H.GuestName, H.FistName, H.RoomNo
FROM DATA_FOMessage M LEFT JOIN DATA_InHouse H ON H.ID = M.InHouse
WHERE M.NgayThang BETWEEN @mvarNgayDau AND @mvarNgayCuoi
ORDER BY M.ID;
GO
CREATE PROCEDURE DATA_FOMessage_Load_ByParent @mvarParent int
AS
SELECT M.ID, Parrent, NgayThang, InHouse, MessageFrom, MessageSubject, Message, Comment, Status, FlagType, NguoiGui, NgayNhan, NguoiNhan,
 H.GuestName, H.FistName, H.RoomNo
FROM DATA_FOMessage M LEFT JOIN DATA_InHouse H ON H.ID = M.InHouse
WHERE M.Parrent = @mvarParent
ORDER BY M.ID;
GO
CREATE PROCEDURE DATA_FOMessage_Load_ByStatus @mvarStatus int
AS
SELECT M.ID, Parrent, NgayThang, InHouse, MessageFrom, MessageSubject, Message, Comment, Status, FlagType, NguoiGui, NgayNhan, NguoiNhan,
 H.GuestName, H.FistName, H.RoomNo
FROM DATA_FOMessage M LEFT JOIN DATA_InHouse H ON H.ID = M.InHouse
WHERE M.Status = @mvarStatus
ORDER BY M.ID;
GO
CREATE PROCEDURE DATA_FOMessage_Load_ByFlagType @mvarFlagType int
AS
SELECT M.ID, Parrent, NgayThang, InHouse, MessageFrom, MessageSubject, Message, Comment, Status, FlagType, NguoiGui, NgayNhan, NguoiNhan,
 H.GuestName, H.FistName, H.RoomNo
FROM DATA_FOMessage M LEFT JOIN DATA_InHouse H ON H.ID = M.InHouse
WHERE M.FlagType = @mvarFlagType
ORDER BY M.ID;
GO
CREATE PROCEDURE DATA_FOMessage_Load_ByInHouse @mvarInHouse int
AS
SELECT M.ID, Parrent, NgayThang, InHouse, MessageFrom, MessageSubject, Message, Comment, Status, FlagType, NguoiGui, NgayNhan, NguoiNhan,
 H.GuestName, H.FistName, H.RoomNo
FROM DATA_FOMessage M LEFT JOIN DATA_InHouse H ON H.ID = M.InHouse
WHERE M.InHouse = @mvarInHouse
ORDER BY M.ID;
GO
CREATE PROCEDURE DATA_FOMessage_Delete_ByParent @mvarParrent int
AS
DELETE FROM DATA_FOMessage WHERE Parrent = @mvarParrent;
GO
CREATE PROCEDURE DATA_FOMessage_UpdateStatus @mvarID int, @mvarStatus int
AS
UPDATE DATA_FOMessage SET Status = @mvarStatus WHERE ID = @mvarID;
GO
CREATE PROCEDURE DATA_FOMessage_UpdateRead @mvarID int, @mvarStatus int, @mvarNguoiNhan nvarchar(50)
AS
UPDATE DATA_FOMessage SET Status = @mvarStatus, NguoiNhan = @mvarNguoiNhan, NgayNhan = GETDATE()
WHERE ID = @mvarID;
GO
CREATE TABLE DATA_FOTracerMessage (
    ID int IDENTITY(1,1) PRIMARY KEY,
    Parent int,
    ParentMe int,
    NgayThang datetime,
    IDFrom int,
    IDTo int,
    InHouse int,
    Guest int,
    Reservation int,
    MessageSubject nvarchar(255),
    Message nvarchar(2000),
    Comment nvarchar(1000),
    Status int,
    FlagType int,
    DateFrom datetime,
    DateTo datetime,
    Department nvarchar(50),
    NguoiGui nvarchar(50),
    NgayNhan datetime,
    NguoiNhan nvarchar(50)
)
GO
CREATE PROCEDURE DATA_FOTracerMessage_Load @mvarID int
AS
SELECT M.ID, Parent, ParentMe, NgayThang, IDFrom, IDTo, InHouse, Guest, Reservation, MessageSubject, Message, Comment, Status, FlagType, DateFrom, DateTo, Department, NguoiGui, NgayNhan, NguoiNhan,
 H.GuestName, H.FistName, H.RoomNo
FROM DATA_FOTracerMessage M LEFT JOIN DATA_InHouse H ON H.ID = M.InHouse
WHERE M.ID = @mvarID
ORDER BY M.ID;
GO
CREATE PROCEDURE DATA_FOTracerMessage_Insert @mvarID int OUTPUT, @mvarParent int, @mvarParentMe int, @mvarNgayThang datetime, @mvarIDFrom int, @mvarIDTo int, @mvarInHouse int, @mvarGuest int, @mvarReservation int, @mvarMessageSubject nvarchar(255), @mvarMessage nvarchar(2000), @mvarComment nvarchar(1000), @mvarStatus int, @mvarFlagType int, @mvarDateFrom datetime, @mvarDateTo datetime, @mvarDepartment nvarchar(50), @mvarNguoiGui nvarchar(50), @mvarNgayNhan datetime, @mvarNguoiNhan nvarchar(50)
AS
INSERT INTO DATA_FOTracerMessage (Parent, ParentMe, NgayThang, IDFrom, IDTo, InHouse, Guest, Reservation, MessageSubject, Message, Comment, Status, FlagType, DateFrom, DateTo, Department, NguoiGui, NgayNhan, NguoiNhan)
VALUES (@mvarParent, @mvarParentMe, @mvarNgayThang, @mvarIDFrom, @mvarIDTo, @mvarInHouse, @mvarGuest, @mvarReservation, @mvarMessageSubject, @mvarMessage, @mvarComment, @mvarStatus, @mvarFlagType, @mvarDateFrom, @mvarDateTo, @mvarDepartment, @mvarNguoiGui, @mvarNgayNhan, @mvarNguoiNhan);
SET @mvarID = SCOPE_IDENTITY();
GO
CREATE PROCEDURE DATA_FOTracerMessage_Update @mvarID int, @mvarParent int, @mvarParentMe int, @mvarNgayThang datetime, @mvarIDFrom int, @mvarIDTo int, @mvarInHouse int, @mvarGuest int, @mvarReservation int, @mvarMessageSubject nvarchar(255), @mvarMessage nvarchar(2000), @mvarComment nvarchar(1000), @mvarStatus int, @mvarFlagType int, @mvarDateFrom datetime, @mvarDateTo datetime, @mvarDepartment nvarchar(50), @mvarNguoiGui nvarchar(50), @mvarNgayNhan datetime, @mvarNguoiNhan nvarchar(50)
AS
UPDATE DATA_FOTracerMessage SET Parent = @mvarParent, ParentMe = @mvarParentMe, NgayThang = @mvarNgayThang, IDFrom = @mvarIDFrom, IDTo = @mvarIDTo, InHouse = @mvarInHouse, Guest = @mvarGuest, Reservation = @mvarReservation, MessageSubject = @mvarMessageSubject, Message = @mvarMessage, Comment = @mvarComment, Status = @mvarStatus, FlagType = @mvarFlagType, DateFrom = @mvarDateFrom, DateTo = @mvarDateTo, Department = @mvarDepartment, NguoiGui = @mvarNguoiGui, NgayNhan = @mvarNgayNhan, NguoiNhan = @mvarNguoiNhan
WHERE ID = @mvarID;
GO
CREATE PROCEDURE DATA_FOTracerMessage_Delete @mvarID int
AS
DELETE FROM DATA_FOTracerMessage WHERE ID = @mvarID;
GO
CREATE PROCEDURE DATA_FOTracerMessage_Load_All
AS
SELECT M.ID, Parent, ParentMe, NgayThang, IDFrom, IDTo, InHouse, Guest, Reservation, MessageSubject, Message, Comment, Status, FlagType, DateFrom, DateTo, Department, NguoiGui, NgayNhan, NguoiNhan,
 H.GuestName, H.FistName, H.RoomNo
FROM DATA_FOTracerMessage M LEFT JOIN DATA_InHouse H ON H.ID = M.InHouse
ORDER BY M.ID;
GO
CREATE PROCEDURE DATA_FOTracerMessage_Load_ByParent @mvarParent int
AS
SELECT M.ID, Parent, ParentMe, NgayThang, IDFrom, IDTo, InHouse, Guest, Reservation, MessageSubject, Message, Comment, Status, FlagType, DateFrom, DateTo, Department, NguoiGui, NgayNhan, NguoiNhan,
 H.GuestName, H.FistName, H.RoomNo
FROM DATA_FOTracerMessage M LEFT JOIN DATA_InHouse H ON H.ID = M.InHouse
WHERE M.Parent = @mvarParent
ORDER BY M.ID;
GO
CREATE PROCEDURE DATA_FOTracerMessage_Load_ByNgayThang @mvarNgayDau datetime, @mvarNgayCuoi datetime
AS
SELECT M.ID, Parent, ParentMe, NgayThang, IDFrom, IDTo, InHouse, Guest, Reservation, MessageSubject, Message, Comment, Status, FlagType, DateFrom, DateTo, Department, NguoiGui, NgayNhan, NguoiNhan,
 H.GuestName, H.FistName, H.RoomNo
FROM DATA_FOTracerMessage M LEFT JOIN DATA_InHouse H ON H.ID = M.InHouse
WHERE M.NgayThang BETWEEN @mvarNgayDau AND @mvarNgayCuoi
ORDER BY M.ID;
GO
CREATE PROCEDURE DATA_FOTracerMessage_Load_ByInHouse @mvarInHouse int
AS
SELECT M.ID, Parent, ParentMe, NgayThang, IDFrom, IDTo, InHouse, Guest, Reservation, MessageSubject, Message, Comment, Status, FlagType, DateFrom, DateTo, Department, NguoiGui, NgayNhan, NguoiNhan,
 H.GuestName, H.FistName, H.RoomNo
FROM DATA_FOTracerMessage M LEFT JOIN DATA_InHouse H ON H.ID = M.InHouse
WHERE M.InHouse = @mvarInHouse
ORDER BY M.ID;
GO
CREATE PROCEDURE DATA_FOTracerMessage_Load_ByGuest @mvarGuest int
AS
SELECT M.ID, Parent, ParentMe, NgayThang, IDFrom, IDTo, InHouse, Guest, Reservation, MessageSubject, Message, Comment, Status, FlagType, DateFrom, DateTo, Department, NguoiGui, NgayNhan, NguoiNhan,
 H.GuestName, H.FistName, H.RoomNo
FROM DATA_FOTracerMessage M LEFT JOIN DATA_InHouse H ON H.ID = M.InHouse
WHERE M.Guest = @mvarGuest
ORDER BY M.ID;
GO
CREATE PROCEDURE DATA_FOTracerMessage_Load_ByReservation @mvarReservation int
AS
SELECT M.ID, Parent, ParentMe, NgayThang, IDFrom, IDTo, InHouse, Guest, Reservation, MessageSubject, Message, Comment, Status, FlagType, DateFrom, DateTo, Department, NguoiGui, NgayNhan, NguoiNhan,
 H.GuestName, H.FistName, H.RoomNo
FROM DATA_FOTracerMessage M LEFT JOIN DATA_InHouse H ON H.ID = M.InHouse
WHERE M.Reservation = @mvarReservation
ORDER BY M.ID;
GO
CREATE PROCEDURE DATA_FOTracerMessage_Load_ByStatus @mvarStatus int
AS
SELECT M.ID, Parent, ParentMe, NgayThang, IDFrom, IDTo, InHouse, Guest, Reservation, MessageSubject, Message, Comment, Status, FlagType, DateFrom, DateTo, Department, NguoiGui, NgayNhan, NguoiNhan,
 H.GuestName, H.FistName, H.RoomNo
FROM DATA_FOTracerMessage M LEFT JOIN DATA_InHouse H ON H.ID = M.InHouse
WHERE M.Status = @mvarStatus
ORDER BY M.ID;
GO
CREATE PROCEDURE DATA_FOTracerMessage_Load_ByFlagType @mvarFlagType int
AS
SELECT M.ID, Parent, ParentMe, NgayThang, IDFrom, IDTo, InHouse, Guest, Reservation, MessageSubject, Message, Comment, Status, FlagType, DateFrom, DateTo, Department, NguoiGui, NgayNhan, NguoiNhan,
 H.GuestName, H.FistName, H.RoomNo
FROM DATA_FOTracerMessage M LEFT JOIN DATA_InHouse H ON H.ID = M.InHouse
WHERE M.FlagType = @mvarFlagType
ORDER BY M.ID;
GO
CREATE PROCEDURE DATA_FOTracerMessage_Load_ByFlagType_InHouse @mvarFlagType int, @mvarInHouse int
AS
SELECT M.ID, Parent, ParentMe, NgayThang, IDFrom, IDTo, InHouse, Guest, Reservation, MessageSubject, Message, Comment, Status, FlagType, DateFrom, DateTo, Department, NguoiGui, NgayNhan, NguoiNhan,
 H.GuestName, H.FistName, H.RoomNo
FROM DATA_FOTracerMessage M LEFT JOIN DATA_InHouse H ON H.ID = M.InHouse
WHERE M.FlagType = @mvarFlagType AND M.InHouse = @mvarInHouse
ORDER BY M.ID;
GO
CREATE PROCEDURE DATA_FOTracerMessage_Delete_ByParent @mvarParent int
AS
DELETE FROM DATA_FOTracerMessage WHERE Parent = @mvarParent;
GO
CREATE PROCEDURE DATA_FOTracerMessage_UpdateResolved @mvarID int, @mvarStatus int, @mvarNguoiNhan nvarchar(50)
AS
UPDATE DATA_FOTracerMessage SET Status = @mvarStatus, NguoiNhan = @mvarNguoiNhan, NgayNhan = GETDATE()
WHERE ID = @mvarID;
GO
