#Region "R_ENUMERATION"
''' <summary>
''' Border style
''' </summary>
Public Enum R_eBorderStyle
    None = 0
    Solid = 1
End Enum
''' <summary>
''' Roundig Method
''' </summary>
Public Enum R_eRoundingMethod
    ''' <summary>
    ''' Up is 0, so an unset method rounds up. Set_Rounding takes this enum.
    ''' </summary>
    Up = 0
    Down = 1
    UpDown = 2
End Enum
''' <summary>
''' Implicit values: Init is 0 and Normal is 6. Add new states at the end so stored or compared
''' numbers keep their meaning.
''' </summary>
Public Enum R_eGridStatus
    Init
    Add
    Edit
    Delete
    Save
    Cancel
    Normal
End Enum
''' <summary>
''' Access button control on Form
''' </summary>
Public Enum R_eAccess
    ''' <summary>
    ''' Values are explicit. Keep them stable if they are stored or compared as integers.
    ''' </summary>
    Add = 0
    Update = 1
    Delete = 2
    Print = 3
    View = 4
End Enum

Public Enum R_eGridType
    BatchUpdating = 0
    Navigator = 1
    Original = 2
End Enum

''' <summary>
''' Lock is 0, so an unset value means Lock.
''' </summary>
Public Enum R_eLockUnlock
    Lock = 0
    Unlock = 1
End Enum

''' <summary>
''' Mover type of Grid : one by one or the whole of records
''' </summary>
Public Enum R_eMoverGridType
    OneByOne = 0
    Whole = 1
End Enum

''' <summary>
''' Status of move ent :insert(from avaliable to Selected) , remove(from selected to Avaliavle)
''' </summary>
Public Enum R_eMoverStatus
    Insert = 0
    Remove = 1
End Enum

''' <summary>
''' Adalah Opsi Output pada Crystal Reports commmand Client javascript
''' </summary>
Public Enum R_eCrystalOutputOption
    ''' <summary>
    ''' Mengirim data langsung ke Printer
    ''' </summary>
    Print = 0
    ''' <summary>
    ''' Mengirim data keluaran ke file pdf, lalu menampilkannya pada viewer dari browser
    ''' </summary>
    View = 1
    ''' <summary>
    ''' Mengirim data keluaran ke file pdf, selanjutnya mengunduh file tersebut ke lokasi tertentu
    ''' </summary>
    Pdf = 2
    ''' <summary>
    ''' Mengirim data keluaran ke file report crystal, selanjutnya terdapat viewer didalam browser yang dapat mengatur report bawaan crystalnya
    ''' </summary>
    Crystal = 3
End Enum
''' <summary>
''' Generate is 0, so an unset option only builds the file.
''' </summary>
Public Enum R_eMailMergeOutputOption
    'Generates only .docx file
    Generate = 0
    'Generate .docx file and show it (by opening Microsoft Word or wordpad.exe)
    View = 1
    'Generate .docx file and print it (by opening Microsoft Word with print command line, or execute the .docx file using wordpad.exe with peritNoPrompt parameter)
    Print = 2
End Enum
''' <summary>
''' NoDisplay is 0, so an unset value means no view.
''' </summary>
Public Enum R_eFindModel
    ''' <summary>
    ''' Tanpa View
    ''' </summary>
    NoDisplay
    ''' <summary>
    ''' Data Hanya dapat dilihat, tidak dapat diedit
    ''' </summary>
    ViewOnly
    ''' <summary>
    ''' Data bisa dilihat, dan diedit (sesuai dengan akses yang diberikan)
    ''' </summary>
    Normal
    ''' <summary>
    ''' Find dikembalikan ke keadaan awal
    ''' </summary>
    Reset
    ''' <summary>
    ''' Nilai berubah: conductor dan anaknya mendapat akses "V"
    ''' </summary>
    ValueChange
End Enum
''' <summary>
''' Model bentuk form, mode yang digunakan bisa .
''' </summary>
Public Enum R_eFormModel
    ''' <summary>
    ''' Form untuk input data tunggal atau data master
    ''' </summary>
    Detail
    ''' <summary>
    ''' Form Pilihan data pada Find
    ''' </summary>
    Find
    ''' <summary>
    ''' For Data not dipakai disini
    ''' </summary>
    LookUp
    ''' <summary>
    ''' No Mode
    ''' </summary>
    MainForm
    ''' <summary>
    ''' Form yang dipakai untuk memproses pencetakan data dan Membuat laporan bisnis
    ''' </summary>
    Print
    ''' <summary>
    ''' Form yang dipakai untuk memproses data bisnis misalkan transaksi dan perpindahan data antar dokumen 
    ''' </summary>
    RunForm
    ''' <summary>
    ''' Form yang dipakai untuk memproses data bisnis misalkan transaksi dan perpindahan data antar dokumen, pada form ini, tidak ada previous form.
    ''' Process berdiri sendiri
    ''' </summary>
    RunProg
    ''' <summary>
    ''' LookupLookup
    ''' </summary>
    LookUpGrid
    ''' <summary>
    ''' Predefine
    ''' </summary>
    Predefine
    ''' <summary>
    ''' Form yang dipakai hanya untuk menampilkan data
    ''' </summary>
    View
    ''' <summary>
    ''' Form yang dipakai untuk melihat dan memilah data dalam bentuk grouping dan column yg diperoleh berdasarkan Agregate tabel 
    ''' </summary>
    Pivot
    ''' <summary>
    ''' For MailMerge
    ''' </summary>
    MailMerge
    ''' <summary>
    ''' For Inquiry
    ''' </summary>
    Inquiry
    ''' <summary>
    ''' Members have implicit values counted from Detail = 0, so PopUp is 13. Inserting a member
    ''' earlier shifts every later value.
    ''' </summary>
    PopUp

End Enum
''' <summary>
''' Grid access 
''' </summary>
Public Enum R_eGridFilter

    ''' <summary>
    ''' Basic is 0 and is the default filter.
    ''' </summary>
    Basic = 0
    Excel = 1
End Enum
''' <summary>
''' None is -1, so a field left at its default of 0 reads as Normal, not None.
''' </summary>
Public Enum R_eGridMode
    ''' <summary>
    ''' No Mode
    ''' </summary>
    None = -1
    Normal = 0
    ''' <summary>
    ''' Add records on Grid control
    ''' </summary>
    Add = 1
    ''' <summary>
    ''' Edit records on Grid control
    ''' </summary>
    Edit = 2
End Enum

''' <summary>
''' RegularService is 0, so an unset value selects the regular client.
''' </summary>
Public Enum e_ServiceClientType
    RegularService = 0
    StreamingService = 1
End Enum
#End Region
