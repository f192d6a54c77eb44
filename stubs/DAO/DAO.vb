' Part of the DAO stand-in: the names that the files write as DAO.X. Each class is the
' Microsoft.Office.Interop.Access.Dao class of the same name (every object the stand-in hands out is of
' the type below, so it fits a variable of either spelling); the enums carry the same values.
Namespace DAO

  Public Class DBEngine
    Inherits Microsoft.Office.Interop.Access.Dao.DBEngine
  End Class

  Public Class Workspace
    Inherits Microsoft.Office.Interop.Access.Dao.Workspace
  End Class

  Public Class Database
    Inherits Microsoft.Office.Interop.Access.Dao.Database
  End Class

  Public Class TableDefs
    Inherits Microsoft.Office.Interop.Access.Dao.TableDefs
  End Class

  Public Class TableDef
    Inherits Microsoft.Office.Interop.Access.Dao.TableDef
  End Class

  Public Class Fields
    Inherits Microsoft.Office.Interop.Access.Dao.Fields
  End Class

  Public Class Field
    Inherits Microsoft.Office.Interop.Access.Dao.Field
  End Class

  Public Class Recordset
    Inherits Microsoft.Office.Interop.Access.Dao.Recordset
  End Class

  Public Enum RecordsetTypeEnum
    dbOpenTable = 1
    dbOpenDynaset = 2
    dbOpenSnapshot = 4
    dbOpenForwardOnly = 8
    dbOpenDynamic = 16
  End Enum

  Public Enum WorkspaceTypeEnum
    dbUseODBC = 1
    dbUseJet = 2
  End Enum

  Public Enum LockTypeEnum
    dbPessimistic = 2
    dbOptimistic = 3
  End Enum

  Public Enum DriverPromptEnum
    dbDriverCompleteRequired = 3
  End Enum

  Public Enum UpdateCriteriaEnum
    dbUpdateRegular = 1
  End Enum

  Public Enum FieldAttributeEnum
    dbFixedField = 1
    dbVariableField = 2
    dbAutoIncrField = 16
    dbUpdatableField = 32
  End Enum

  Public Enum TableDefAttributeEnum
    dbAttachExclusive = 65536
    dbAttachedTable = 1073741824
  End Enum

  Public Enum DataTypeEnum
    dbBoolean = 1
    dbByte = 2
    dbInteger = 3
    dbLong = 4
    dbCurrency = 5
    dbSingle = 6
    dbDouble = 7
    dbDate = 8
    dbBinary = 9
    dbText = 10
    dbLongBinary = 11
    dbMemo = 12
    dbGUID = 15
    dbBigInt = 16
    dbVarBinary = 17
    dbChar = 18
    dbNumeric = 19
    dbDecimal = 20
    dbFloat = 21
    dbTime = 22
    dbTimeStamp = 23
  End Enum
End Namespace
