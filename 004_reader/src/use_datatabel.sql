CREATE TABLE use_datatabel (
  autoid INTEGER PRIMARY KEY AUTOINCREMENT,
  student_name NVARCHAR(50) NOT NULL,
  ID_number NVARCHAR(50),
  gender NVARCHAR(50),
  nation NVARCHAR(50),
  birth_date NVARCHAR(50),
  address NVARCHAR(50),
  class_name NVARCHAR(50),
  phone NVARCHAR(50),
  remark NVARCHAR(50)
);
