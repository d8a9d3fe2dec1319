' Named speed presets; Custom is -1, unlike the other non-negative values.
Namespace Models
Public Enum ScrapingSpeed
    Turbo = 0
    Fast = 200
    Normal = 1000
    Safe = 2500
    Custom = -1
End Enum
End Namespace
