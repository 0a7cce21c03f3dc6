Namespace Logbook
''' <summary>
''' The numeric values are fixed; zero means Unknown where it exists.
''' </summary>
Public Enum eEntryType
    Unknown = 0
    Shore = 1
    Boat = 2
End Enum

Public Enum eSupplyType
    ''' <summary>
    ''' OC is zero, so it is the default.
    ''' </summary>
    OC = 0
    SCR = 1
    CCR = 2
End Enum

''' <summary>
''' The SupplyType stored with a dive or tank: any value other than SingleTank is a rebreather.
''' </summary>
Public Enum SupplyType
    SingleTank = 0
    Rebreather = 1
End Enum

Public Enum eTankType
    Unknown = 0
    Alu = 1
    Steel = 2
    Carbon = 3
End Enum

Public Enum eWaterType
    Unknown = 0
    Salt = 1
    Fresh = 2
    Brackish = 3
End Enum

Public Enum eVisibility
    Unknown = 0
    Good = 1
    Average = 2
    Bad = 3
End Enum
End Namespace
