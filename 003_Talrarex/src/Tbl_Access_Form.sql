CREATE TABLE Tbl_Access_Form (
    FORMID nvarchar(50) NOT NULL,
    USERID nvarchar(50) NOT NULL,
    SYSTEMID nvarchar(50) NOT NULL,
    READING bit NULL,
    ADDING bit NULL,
    EDITING bit NULL,
    DELETEING bit NULL,
    PRINTING bit NULL
);
