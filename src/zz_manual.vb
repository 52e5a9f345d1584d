Namespace Cylaza.Mediware.CAS.Core
Partial Public Class EMRItemDto
Public Enum EMRItemType
None = 0
End Enum
Public Enum PeriodTypes
Days = 1
Weeks = 2
Hours = 3
Months = 4
Years = 5
End Enum
End Class
Partial Public Class FilesDto
Public Enum FileTypes
None = 0
End Enum
End Class
Partial Public Class PatEducationDto
Public Enum ShareTypes
None = 0
End Enum
End Class
Partial Public Class HospitalSettingsDto
Public Enum AppointmentModes
SlotBased = 0
APPToken = 1
ScheduleMode = 2
SessionBasedMode = 3
End Enum
End Class
End Namespace
