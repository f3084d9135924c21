' Converts a Windows time zone name into an IANA zone name, as a partial piece of the form class,
' through one self-contained function. The function keeps two local string arrays as row-aligned
' columns of one table, and a name's position in the Windows column picks the IANA name at the
' same position. Nothing persists between calls, because both arrays are rebuilt on each call. A
' name that is not found is reported through WriteEventErrorLog, along with the caller's subject
' text, and the caller receives Nothing. Callers must therefore handle a missing result
' themselves.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Looks up val, a Windows zone name, in the ianaToWin column and returns the winToIana entry
    ''' in the same row. For example, "Pacific Standard Time" first appears at index 16, so the
    ''' method returns "America/Los_Angeles". subj plays no part in the lookup and only enriches the
    ''' log text when the lookup fails. The result is either one of the fixed strings in winToIana
    ''' or Nothing, never a computed or normalised name. The method reads and writes no field of the
    ''' form.
    ''' </summary>
    Public Function WindowstoIana(ByVal val As String, ByVal subj As String) As String
        ' Holds the row index found by Array.IndexOf. It is a valid position from 0 upward on a
        ' match and -1 when val is absent, and the branch below tests that -1 sentinel rather than
        ' a range.
        Dim i As Integer

        ' Despite its name, this array holds the IANA side of the table and is only ever read as
        ' the output column. Row n here pairs with row n of ianaToWin, so any insert, delete or
        ' reorder must be mirrored there at exactly the same position, or every later row returns
        ' a neighbour's zone. Some IANA names repeat, such as "Europe/Belgrade",
        ' "America/Chihuahua" and "Asia/Kamchatka", because several Windows spellings lead to
        ' them. The closing rows also hold entries that are not region names, such as "Etc/GMT+12"
        ' and "GMT-05:00".
        Dim winToIana() As String = { _
           "Pacific/Apia", _
           "Pacific/Honolulu", _
           "Pacific/Niue", _
           "Pacific/Pago_Pago", _
           "America/Adak", _
           "Pacific/Fakaofo", _
           "Pacific/Midway", _
           "Pacific/Johnston", _
           "Pacific/Rarotonga", _
           "Pacific/Tahiti", _
           "Pacific/Marquesas", _
           "America/Anchorage", _
           "America/Juneau", _
           "America/Nome", _
           "America/Yakutat", _
           "Pacific/Gambier", _
           "America/Los_Angeles", _
           "America/Dawson", _
           "America/Santa_Isabel", _
           "America/Tijuana", _
           "America/Vancouver", _
           "America/Whitehorse", _
           "Pacific/Pitcairn", _
           "America/Denver", _
           "America/Cambridge_Bay", _
           "America/Chihuahua", _
           "America/Dawson_Creek", _
           "America/Boise", _
           "America/Edmonton", _
           "America/Hermosillo", _
           "America/Inuvik", _
           "America/Mazatlan", _
           "America/Phoenix", _
           "America/Ojinaga", _
           "America/Shiprock", _
           "America/Yellowknife", _
           "America/Belize", _
           "America/Mexico_City", _
           "America/Chicago", _
           "America/Costa_Rica", _
           "America/El_Salvador", _
           "America/Guatemala", _
           "America/Indiana/Knox", _
           "America/Indiana/Tell_City", _
           "America/Managua", _
           "America/Matamoros", _
           "America/Menominee", _
           "America/Merida", _
           "America/Cancun", _
           "America/Monterrey", _
           "America/North_Dakota/Center", _
           "America/North_Dakota/New_Salem", _
           "America/Rainy_River", _
           "America/Rankin_Inlet", _
           "America/Regina", _
           "America/Swift_Current", _
           "America/Tegucigalpa", _
           "America/Winnipeg", _
           "Pacific/Easter", _
           "Pacific/Galapagos", _
           "America/New_York", _
           "America/Bogota", _
           "America/Cayman", _
           "America/Detroit", _
           "America/Grand_Turk", _
           "America/Guayaquil", _
           "America/Havana", _
           "America/Indiana/Indianapolis", _
           "America/Indiana/Marengo", _
           "America/Indiana/Petersburg", _
           "America/Indiana/Vevay", _
           "America/Indiana/Vincennes", _
           "America/Indiana/Winamac", _
           "America/Iqaluit", _
           "America/Jamaica", _
           "America/Kentucky/Louisville", _
           "America/Kentucky/Monticello", _
           "America/Lima", _
           "America/Montreal", _
           "America/Nassau", _
           "America/Atikokan", _
           "America/Nipigon", _
           "America/Panama", _
           "America/Pangnirtung", _
           "America/Port-au-Prince", _
           "America/Resolute", _
           "America/Thunder_Bay", _
           "America/Toronto", _
           "America/Caracas", _
           "America/Santiago", _
           "America/Halifax", _
           "America/Aruba", _
           "America/Asuncion", _
           "America/Barbados", _
           "America/Blanc-Sablon", _
           "America/Boa_Vista", _
           "America/Campo_Grande", _
           "America/Cuiaba", _
           "America/Curacao", _
           "America/Dominica", _
           "America/Eirunepe", _
           "America/Glace_Bay", _
           "America/Goose_Bay", _
           "America/Grenada", _
           "America/Guadeloupe", _
           "America/Guyana", _
           "America/Antigua", _
           "America/La_Paz", _
           "America/Manaus", _
           "America/Marigot", _
           "America/Martinique", _
           "America/Moncton", _
           "America/Montserrat", _
           "America/Port_of_Spain", _
           "America/Porto_Velho", _
           "America/Puerto_Rico", _
           "America/Rio_Branco", _
           "America/Anguilla", _
           "America/Santo_Domingo", _
           "America/St_Barthelemy", _
           "America/St_Kitts", _
           "America/St_Lucia", _
           "America/St_Thomas", _
           "America/St_Vincent", _
           "America/Thule", _
           "America/Tortola", _
           "Antarctica/Palmer", _
           "Atlantic/Bermuda", _
           "America/St_Johns", _
           "America/Sao_Paulo", _
           "America/Argentina/Buenos_Aires", _
           "America/Argentina/Catamarca", _
           "America/Argentina/Cordoba", _
           "America/Argentina/Jujuy", _
           "America/Argentina/La_Rioja", _
           "America/Argentina/Mendoza", _
           "America/Argentina/Rio_Gallegos", _
           "America/Argentina/Salta", _
           "America/Argentina/San_Juan", _
           "America/Argentina/San_Luis", _
           "America/Argentina/Tucuman", _
           "America/Argentina/Ushuaia", _
           "America/Bahia", _
           "America/Belem", _
           "America/Cayenne", _
           "America/Fortaleza", _
           "America/Godthab", _
           "America/Maceio", _
           "America/Miquelon", _
           "America/Montevideo", _
           "America/Paramaribo", _
           "America/Recife", _
           "America/Santarem", _
           "America/Araguaina", _
           "Antarctica/Rothera", _
           "Atlantic/Stanley", _
           "America/Noronha", _
           "Atlantic/South_Georgia", _
           "America/Scoresbysund", _
           "Atlantic/Azores", _
           "Atlantic/Cape_Verde", _
           "Europe/London", _
           "Africa/Accra", _
           "Africa/Bamako", _
           "Africa/Banjul", _
           "Africa/Bissau", _
           "Africa/Casablanca", _
           "Africa/Conakry", _
           "Africa/Dakar", _
           "Africa/El_Aaiun", _
           "Africa/Freetown", _
           "Africa/Lome", _
           "Africa/Monrovia", _
           "Africa/Nouakchott", _
           "Africa/Ouagadougou", _
           "Africa/Sao_Tome", _
           "America/Danmarkshavn", _
           "Antarctica/Vostok", _
           "Atlantic/Canary", _
           "Atlantic/Faroe", _
           "Atlantic/Madeira", _
           "Atlantic/Reykjavik", _
           "Atlantic/St_Helena", _
           "Europe/Dublin", _
           "Europe/Guernsey", _
           "Europe/Isle_of_Man", _
           "Europe/Jersey", _
           "Europe/Lisbon", _
           "Africa/Abidjan", _
           "GMT", _
           "UTC", _
           "Africa/Algiers", _
           "Africa/Bangui", _
           "Africa/Brazzaville", _
           "Africa/Ceuta", _
           "Africa/Douala", _
           "Africa/Kinshasa", _
           "Africa/Lagos", _
           "Africa/Libreville", _
           "Africa/Luanda", _
           "Africa/Malabo", _
           "Africa/Ndjamena", _
           "Africa/Niamey", _
           "Africa/Porto-Novo", _
           "Africa/Tunis", _
           "Africa/Windhoek", _
           "Europe/Amsterdam", _
           "Arctic/Longyearbyen", _
           "Europe/Andorra", _
           "Europe/Belgrade", _
           "Europe/Berlin", _
           "Europe/Bratislava", _
           "Europe/Brussels", _
           "Europe/Budapest", _
           "Europe/Copenhagen", _
           "Europe/Gibraltar", _
           "Europe/Ljubljana", _
           "Europe/Luxembourg", _
           "Europe/Madrid", _
           "Europe/Malta", _
           "Europe/Monaco", _
           "Europe/Oslo", _
           "Europe/Paris", _
           "Europe/Podgorica", _
           "Europe/Prague", _
           "Europe/Rome", _
           "Europe/San_Marino", _
           "Europe/Sarajevo", _
           "Europe/Skopje", _
           "Europe/Stockholm", _
           "Europe/Tirane", _
           "Europe/Vaduz", _
           "Europe/Vatican", _
           "Europe/Vienna", _
           "Europe/Warsaw", _
           "Europe/Zagreb", _
           "Europe/Zurich", _
           "Africa/Blantyre", _
           "Africa/Bujumbura", _
           "Africa/Cairo", _
           "Africa/Gaborone", _
           "Africa/Harare", _
           "Africa/Johannesburg", _
           "Africa/Kigali", _
           "Africa/Lubumbashi", _
           "Africa/Lusaka", _
           "Africa/Maputo", _
           "Africa/Maseru", _
           "Africa/Mbabane", _
           "Asia/Beirut", _
           "Asia/Amman", _
           "Africa/Tripoli", _
           "Europe/Minsk", _
           "Asia/Gaza", _
           "Asia/Jerusalem", _
           "Asia/Nicosia", _
           "Europe/Athens", _
           "Europe/Bucharest", _
           "Europe/Chisinau", _
           "Europe/Helsinki", _
           "Europe/Istanbul", _
           "Europe/Kiev", _
           "Europe/Mariehamn", _
           "Europe/Riga", _
           "Europe/Simferopol", _
           "Europe/Sofia", _
           "Europe/Tallinn", _
           "Europe/Uzhgorod", _
           "Europe/Vilnius", _
           "Europe/Zaporozhye", _
           "Africa/Addis_Ababa", _
           "Africa/Asmara", _
           "Africa/Dar_es_Salaam", _
           "Africa/Djibouti", _
           "Africa/Juba", _
           "Africa/Kampala", _
           "Africa/Khartoum", _
           "Africa/Mogadishu", _
           "Africa/Nairobi", _
           "Antarctica/Syowa", _
           "Asia/Aden", _
           "Asia/Baghdad", _
           "Asia/Bahrain", _
           "Asia/Kuwait", _
           "Asia/Qatar", _
           "Asia/Riyadh", _
           "Europe/Kaliningrad", _
           "Asia/Damascus", _
           "Indian/Antananarivo", _
           "Indian/Comoro", _
           "Indian/Mayotte", _
           "Asia/Tehran", _
           "Asia/Baku", _
           "Asia/Dubai", _
           "Asia/Muscat", _
           "Asia/Tbilisi", _
           "Asia/Yerevan", _
           "Europe/Moscow", _
           "Europe/Samara", _
           "Europe/Volgograd", _
           "Indian/Mahe", _
           "Indian/Mauritius", _
           "Indian/Reunion", _
           "Asia/Kabul", _
           "Asia/Aqtau", _
           "Asia/Aqtobe", _
           "Asia/Ashgabat", _
           "Asia/Dushanbe", _
           "Asia/Karachi", _
           "Asia/Oral", _
           "Asia/Samarkand", _
           "Asia/Tashkent", _
           "Indian/Kerguelen", _
           "Indian/Maldives", _
           "Asia/Colombo", _
           "Asia/Calcutta", _
           "Asia/Katmandu", _
           "Asia/Almaty", _
           "Antarctica/Mawson", _
           "Asia/Bishkek", _
           "Asia/Dhaka", _
           "Asia/Qyzylorda", _
           "Asia/Thimphu", _
           "Asia/Yekaterinburg", _
           "Indian/Chagos", _
           "Asia/Rangoon", _
           "Indian/Cocos", _
           "Asia/Bangkok", _
           "Antarctica/Davis", _
           "Asia/Saigon", _
           "Asia/Hovd", _
           "Asia/Jakarta", _
           "Asia/Novokuznetsk", _
           "Asia/Novosibirsk", _
           "Asia/Omsk", _
           "Asia/Phnom_Penh", _
           "Asia/Pontianak", _
           "Asia/Vientiane", _
           "Indian/Christmas", _
           "Australia/Perth", _
           "Asia/Brunei", _
           "Asia/Shanghai", _
           "Asia/Chongqing", _
           "Asia/Harbin", _
           "Asia/Hong_Kong", _
           "Asia/Kashgar", _
           "Asia/Krasnoyarsk", _
           "Asia/Kuala_Lumpur", _
           "Asia/Kuching", _
           "Asia/Macau", _
           "Asia/Makassar", _
           "Asia/Manila", _
           "Asia/Choibalsan", _
           "Asia/Singapore", _
           "Asia/Taipei", _
           "Asia/Ulaanbaatar", _
           "Asia/Urumqi", _
           "Antarctica/Casey", _
           "Australia/Eucla", _
           "Asia/Dili", _
           "Asia/Irkutsk", _
           "Asia/Jayapura", _
           "Asia/Pyongyang", _
           "Asia/Seoul", _
           "Asia/Tokyo", _
           "Pacific/Palau", _
           "Australia/Adelaide", _
           "Australia/Darwin", _
           "Australia/Broken_Hill", _
           "Antarctica/DumontDUrville", _
           "Asia/Yakutsk", _
           "Australia/Brisbane", _
           "Australia/Currie", _
           "Australia/Hobart", _
           "Australia/Lindeman", _
           "Australia/Sydney", _
           "Australia/Melbourne", _
           "Pacific/Guam", _
           "Pacific/Port_Moresby", _
           "Pacific/Saipan", _
           "Pacific/Truk", _
           "Australia/Lord_Howe", _
           "Asia/Sakhalin", _
           "Asia/Vladivostok", _
           "Pacific/Efate", _
           "Pacific/Guadalcanal", _
           "Pacific/Kosrae", _
           "Pacific/Noumea", _
           "Pacific/Ponape", _
           "Pacific/Norfolk", _
           "Antarctica/McMurdo", _
           "Antarctica/South_Pole", _
           "Pacific/Fiji", _
           "Asia/Kamchatka", _
           "Asia/Magadan", _
           "Pacific/Auckland", _
           "Asia/Anadyr", _
           "Pacific/Funafuti", _
           "Pacific/Kwajalein", _
           "Pacific/Majuro", _
           "Pacific/Nauru", _
           "Pacific/Tarawa", _
           "Pacific/Wake", _
           "Pacific/Wallis", _
           "Pacific/Tongatapu", _
           "Pacific/Enderbury", _
           "Pacific/Chatham", _
           "Pacific/Kiritimati", _
           "Europe/Belgrade", _
           "Etc/GMT+12", _
           "America/Chihuahua", _
           "America/Mexico_City", _
           "America/Regina", _
           "Etc/GMT", _
           "Asia/Kamchatka", _
           "Asia/Baku", _
           "Europe/Amsterdam", _
           "GMT-05:00", _
           "GMT-08:00", _
           "GMT-04:00" _
           }

        ' Despite its name, this array holds the Windows names and is the column that is searched.
        ' Many rows share a name; for example, "Samoa Standard Time" sits at indexes 0, 2 and 3.
        ' Because the search takes the first match, only the earliest row for each name can ever
        ' be returned. Later duplicates, including the closing rows for "Eastern Standard Time",
        ' "Pacific Standard Time" and "Fiji Standard Time", never change the result. Closing rows
        ' whose names appear nowhere earlier, such as "Azerbaijan Standard Time" or "West-Europa
        ' (standaardtijd)", are the only way those exact strings resolve.
        Dim ianaToWin() As String = { _
            "Samoa Standard Time", _
            "Hawaiian Standard Time", _
            "Samoa Standard Time", _
            "Samoa Standard Time", _
            "Hawaiian Standard Time", _
            "Hawaiian Standard Time", _
            "Hawaiian Standard Time", _
            "Hawaiian Standard Time", _
            "Hawaiian Standard Time", _
            "Hawaiian Standard Time", _
            "Hawaiian Standard Time", _
            "Alaskan Standard Time", _
            "Alaskan Standard Time", _
            "Alaskan Standard Time", _
            "Alaskan Standard Time", _
            "Alaskan Standard Time", _
            "Pacific Standard Time", _
            "Pacific Standard Time", _
            "Pacific Standard Time (Mexico)", _
            "Pacific Standard Time (Mexico)", _
            "Pacific Standard Time", _
            "Pacific Standard Time", _
            "Pacific Standard Time", _
            "Mountain Standard Time", _
            "Mountain Standard Time", _
            "Mountain Standard Time (Mexico)", _
            "Mountain Standard Time", _
            "Mountain Standard Time", _
            "Mountain Standard Time", _
            "Mountain Standard Time", _
            "Mountain Standard Time", _
            "Mountain Standard Time", _
            "US Mountain Standard Time", _
            "US Mountain Standard Time", _
            "Mountain Standard Time", _
            "Mountain Standard Time", _
            "Central America Standard Time", _
            "Central Standard Time (Mexico)", _
            "Central Standard Time", _
            "Central America Standard Time", _
            "Central America Standard Time", _
            "Central America Standard Time", _
            "Central Standard Time", _
            "Central Standard Time", _
            "Central Standard Time", _
            "Central Standard Time", _
            "Central Standard Time", _
            "Central Standard Time", _
            "Central Standard Time (Mexico)", _
            "Central Standard Time (Mexico)", _
            "Central Standard Time", _
            "Central Standard Time", _
            "Central Standard Time", _
            "Central Standard Time", _
            "Central Standard Time", _
            "Central Standard Time", _
            "Central Standard Time", _
            "Central Standard Time", _
            "Central America Standard Time", _
            "Central America Standard Time", _
            "Eastern Standard Time", _
            "SA Pacific Standard Time", _
            "Eastern Standard Time", _
            "Eastern Standard Time", _
            "Eastern Standard Time", _
            "Eastern Standard Time", _
            "SA Pacific Standard Time", _
            "US Eastern Standard Time", _
            "US Eastern Standard Time", _
            "US Eastern Standard Time", _
            "US Eastern Standard Time", _
            "US Eastern Standard Time", _
            "US Eastern Standard Time", _
            "Eastern Standard Time", _
            "Eastern Standard Time", _
            "Eastern Standard Time", _
            "Eastern Standard Time", _
            "SA Pacific Standard Time", _
            "Eastern Standard Time", _
            "Eastern Standard Time", _
            "Eastern Standard Time", _
            "Eastern Standard Time", _
            "SA Pacific Standard Time", _
            "Eastern Standard Time", _
            "Eastern Standard Time", _
            "Eastern Standard Time", _
            "Eastern Standard Time", _
            "Eastern Standard Time", _
            "Venezuela Standard Time", _
            "Pacific SA Standard Time", _
            "Atlantic Standard Time", _
            "Atlantic Standard Time", _
            "Paraguay Standard Time", _
            "Pacific SA Standard Time", _
            "Atlantic Standard Time", _
            "Atlantic Standard Time", _
            "Atlantic Standard Time", _
            "Central Brazilian Standard Time", _
            "Central Brazilian Standard Time", _
            "Pacific SA Standard Time", _
            "Atlantic Standard Time", _
            "Atlantic Standard Time", _
            "Atlantic Standard Time", _
            "Atlantic Standard Time", _
            "Atlantic Standard Time", _
            "Atlantic Standard Time", _
            "Atlantic Standard Time", _
            "SA Western Standard Time", _
            "SA Western Standard Time", _
            "Atlantic Standard Time", _
            "Atlantic Standard Time", _
            "Atlantic Standard Time", _
            "Atlantic Standard Time", _
            "Atlantic Standard Time", _
            "Central Brazilian Standard Time", _
            "Central Brazilian Standard Time", _
            "Central Brazilian Standard Time", _
            "Pacific SA Standard Time", _
            "Atlantic Standard Time", _
            "Atlantic Standard Time", _
            "Atlantic Standard Time", _
            "Atlantic Standard Time", _
            "Atlantic Standard Time", _
            "Atlantic Standard Time", _
            "Atlantic Standard Time", _
            "Atlantic Standard Time", _
            "Atlantic Standard Time", _
            "Atlantic Standard Time", _
            "Newfoundland Standard Time", _
            "E. South America Standard Time", _
            "Argentina Standard Time", _
            "Argentina Standard Time", _
            "Argentina Standard Time", _
            "Argentina Standard Time", _
            "Argentina Standard Time", _
            "Argentina Standard Time", _
            "Argentina Standard Time", _
            "Argentina Standard Time", _
            "Argentina Standard Time", _
            "Argentina Standard Time", _
            "Argentina Standard Time", _
            "Argentina Standard Time", _
            "E. South America Standard Time", _
            "E. South America Standard Time", _
            "SA Eastern Standard Time", _
            "SA Eastern Standard Time", _
            "Greenland Standard Time", _
            "E. South America Standard Time", _
            "E. South America Standard Time", _
            "Montevideo Standard Time", _
            "SA Eastern Standard Time", _
            "SA Eastern Standard Time", _
            "E. South America Standard Time", _
            "E. South America Standard Time", _
            "Argentina Standard Time", _
            "Argentina Standard Time", _
            "Mid-Atlantic Standard Time", _
            "Mid-Atlantic Standard Time", _
            "Azores Standard Time", _
            "Azores Standard Time", _
            "Cape Verde Standard Time", _
            "GMT Standard Time", _
            "GMT Standard Time", _
            "GMT Standard Time", _
            "GMT Standard Time", _
            "GMT Standard Time", _
            "Morocco Standard Time", _
            "GMT Standard Time", _
            "GMT Standard Time", _
            "GMT Standard Time", _
            "GMT Standard Time", _
            "GMT Standard Time", _
            "GMT Standard Time", _
            "GMT Standard Time", _
            "GMT Standard Time", _
            "GMT Standard Time", _
            "GMT Standard Time", _
            "GMT Standard Time", _
            "GMT Standard Time", _
            "GMT Standard Time", _
            "GMT Standard Time", _
            "Greenwich Standard Time", _
            "Greenwich Standard Time", _
            "GMT Standard Time", _
            "GMT Standard Time", _
            "GMT Standard Time", _
            "GMT Standard Time", _
            "GMT Standard Time", _
            "GMT Standard Time", _
            "GMT Standard Time", _
            "Greenwich Standard Time", _
            "W. Central Africa Standard Time", _
            "W. Central Africa Standard Time", _
            "W. Central Africa Standard Time", _
            "W. Central Africa Standard Time", _
            "W. Central Africa Standard Time", _
            "W. Central Africa Standard Time", _
            "W. Central Africa Standard Time", _
            "W. Central Africa Standard Time", _
            "W. Central Africa Standard Time", _
            "W. Central Africa Standard Time", _
            "W. Central Africa Standard Time", _
            "W. Central Africa Standard Time", _
            "W. Central Africa Standard Time", _
            "W. Central Africa Standard Time", _
            "Namibia Standard Time", _
            "W. Europe Standard Time", _
            "W. Europe Standard Time", _
            "W. Europe Standard Time", _
            "Central European Standard Time", _
            "W. Europe Standard Time", _
            "Central European Standard Time", _
            "Romance Standard Time", _
            "Central European Standard Time", _
            "Romance Standard Time", _
            "W. Europe Standard Time", _
            "Central European Standard Time", _
            "W. Europe Standard Time", _
            "Romance Standard Time", _
            "W. Europe Standard Time", _
            "W. Europe Standard Time", _
            "W. Europe Standard Time", _
            "Romance Standard Time", _
            "W. Europe Standard Time", _
            "Central European Standard Time", _
            "W. Europe Standard Time", _
            "W. Europe Standard Time", _
            "Central European Standard Time", _
            "Central European Standard Time", _
            "W. Europe Standard Time", _
            "W. Europe Standard Time", _
            "W. Europe Standard Time", _
            "W. Europe Standard Time", _
            "W. Europe Standard Time", _
            "Central European Standard Time", _
            "Central European Standard Time", _
            "W. Europe Standard Time", _
            "South Africa Standard Time", _
            "South Africa Standard Time", _
            "Egypt Standard Time", _
            "South Africa Standard Time", _
            "South Africa Standard Time", _
            "South Africa Standard Time", _
            "South Africa Standard Time", _
            "South Africa Standard Time", _
            "South Africa Standard Time", _
            "South Africa Standard Time", _
            "South Africa Standard Time", _
            "South Africa Standard Time", _
            "Middle East Standard Time", _
            "Jordan Standard Time", _
            "Middle East Standard Time", _
            "E. Europe Standard Time", _
            "Middle East Standard Time", _
            "Israel Standard Time", _
            "GTB Standard Time", _
            "GTB Standard Time", _
            "GTB Standard Time", _
            "E. Europe Standard Time", _
            "FLE Standard Time", _
            "Turkey Standard Time", _
            "E. Europe Standard Time", _
            "E. Europe Standard Time", _
            "FLE Standard Time", _
            "E. Europe Standard Time", _
            "FLE Standard Time", _
            "FLE Standard Time", _
            "E. Europe Standard Time", _
            "FLE Standard Time", _
            "E. Europe Standard Time", _
            "E. Africa Standard Time", _
            "E. Africa Standard Time", _
            "E. Africa Standard Time", _
            "E. Africa Standard Time", _
            "E. Africa Standard Time", _
            "E. Africa Standard Time", _
            "E. Africa Standard Time", _
            "E. Africa Standard Time", _
            "E. Africa Standard Time", _
            "E. Africa Standard Time", _
            "Arab Standard Time", _
            "Arabic Standard Time", _
            "Arabic Standard Time", _
            "Arab Standard Time", _
            "Arab Standard Time", _
            "Arab Standard Time", _
            "E. Europe Standard Time", _
            "E. Europe Standard Time", _
            "Arab Standard Time", _
            "Arab Standard Time", _
            "Arab Standard Time", _
            "Iran Standard Time", _
            "Caucasus Standard Time", _
            "Arabian Standard Time", _
            "Arabian Standard Time", _
            "Georgian Standard Time", _
            "Caucasus Standard Time", _
            "Russian Standard Time", _
            "Russian Standard Time", _
            "Russian Standard Time", _
            "Mauritius Standard Time", _
            "Mauritius Standard Time", _
            "Mauritius Standard Time", _
            "Afghanistan Standard Time", _
            "West Asia Standard Time", _
            "West Asia Standard Time", _
            "West Asia Standard Time", _
            "West Asia Standard Time", _
            "Pakistan Standard Time", _
            "West Asia Standard Time", _
            "West Asia Standard Time", _
            "West Asia Standard Time", _
            "West Asia Standard Time", _
            "West Asia Standard Time", _
            "Sri Lanka Standard Time", _
            "India Standard Time", _
            "Nepal Standard Time", _
            "Central Asia Standard Time", _
            "Central Asia Standard Time", _
            "Central Asia Standard Time", _
            "Central Asia Standard Time", _
            "Central Asia Standard Time", _
            "Central Asia Standard Time", _
            "Ekaterinburg Standard Time", _
            "Central Asia Standard Time", _
            "Myanmar Standard Time", _
            "Myanmar Standard Time", _
            "SE Asia Standard Time", _
            "SE Asia Standard Time", _
            "SE Asia Standard Time", _
            "N. Central Asia Standard Time", _
            "SE Asia Standard Time", _
            "N. Central Asia Standard Time", _
            "N. Central Asia Standard Time", _
            "N. Central Asia Standard Time", _
            "SE Asia Standard Time", _
            "SE Asia Standard Time", _
            "SE Asia Standard Time", _
            "SE Asia Standard Time", _
            "W. Australia Standard Time", _
            "North Asia Standard Time", _
            "China Standard Time", _
            "China Standard Time", _
            "China Standard Time", _
            "China Standard Time", _
            "North Asia Standard Time", _
            "North Asia Standard Time", _
            "Singapore Standard Time", _
            "North Asia Standard Time", _
            "North Asia Standard Time", _
            "North Asia Standard Time", _
            "North Asia Standard Time", _
            "China Standard Time", _
            "Singapore Standard Time", _
            "Taipei Standard Time", _
            "North Asia East Standard Time", _
            "China Standard Time", _
            "W. Australia Standard Time", _
            "W. Australia Standard Time", _
            "North Asia East Standard Time", _
            "North Asia East Standard Time", _
            "North Asia East Standard Time", _
            "Korea Standard Time", _
            "Korea Standard Time", _
            "Tokyo Standard Time", _
            "North Asia East Standard Time", _
            "Cen. Australia Standard Time", _
            "AUS Central Standard Time", _
            "AUS Central Standard Time", _
            "E. Australia Standard Time", _
            "Yakutsk Standard Time", _
            "E. Australia Standard Time", _
            "Tasmania Standard Time", _
            "Tasmania Standard Time", _
            "E. Australia Standard Time", _
            "AUS Eastern Standard Time", _
            "AUS Eastern Standard Time", _
            "West Pacific Standard Time", _
            "West Pacific Standard Time", _
            "West Pacific Standard Time", _
            "West Pacific Standard Time", _
            "E. Australia Standard Time", _
            "Vladivostok Standard Time", _
            "Vladivostok Standard Time", _
            "Central Pacific Standard Time", _
            "Central Pacific Standard Time", _
            "Central Pacific Standard Time", _
            "Central Pacific Standard Time", _
            "Central Pacific Standard Time", _
            "Central Pacific Standard Time", _
            "New Zealand Standard Time", _
            "New Zealand Standard Time", _
            "Fiji Standard Time", _
            "Fiji Standard Time", _
            "Central Pacific Standard Time", _
            "New Zealand Standard Time", _
            "Fiji Standard Time", _
            "Fiji Standard Time", _
            "Fiji Standard Time", _
            "Fiji Standard Time", _
            "Fiji Standard Time", _
            "Fiji Standard Time", _
            "Fiji Standard Time", _
            "Fiji Standard Time", _
            "Tonga Standard Time", _
            "Tonga Standard Time", _
            "Tonga Standard Time", _
            "Tonga Standard Time", _
            "Central Europe Standard Time", _
            "Dateline Standard Time", _
            "Mexico Standard Time 2", _
            "Mexico Standard Time", _
            "Canada Central Standard Time", _
            "UTC", _
            "Fiji Standard Time", _
            "Azerbaijan Standard Time", _
            "West-Europa (standaardtijd)", _
            "Eastern Standard Time", _
            "Pacific Standard Time", _
            "Eastern Standard Time" _
            }

        ' Array.IndexOf scans from index 0 and stops at the first element equal to val, using
        ' String equality. That comparison is ordinal and case-sensitive, and no whitespace is
        ' trimmed. So "eastern standard time" or "Eastern Standard Time " with a trailing space
        ' finds nothing, while "Eastern Standard Time" stops at index 60 and yields
        ' "America/New_York". If val is Nothing, the search looks for a Nothing element, finds
        ' none and returns -1. The scan is linear over the whole column, so an unknown name is
        ' compared against every row before failing.
        i = Array.IndexOf(ianaToWin, val)
        ' -1 is the only value Array.IndexOf returns for a miss on a zero-based array, so any
        ' other value is a real row. That includes 0, which is why the test is against -1 and not
        ' against zero or a positive number.
        If Not (i = -1) Then
            ' Indexes the output column with the position found in the other column. This is
            ' correct only while both arrays keep the same length and order. If ianaToWin ever
            ' grew longer than winToIana, a match in the extra rows would raise an
            ' index-out-of-range exception here instead of returning a zone.
            Return winToIana(i)
        Else
            ' Reports the unmatched name together with subj so a failure can be traced to the item
            ' being processed. With the & operator, a Nothing val or subj is joined as an empty
            ' string, so building this message does not fail on missing input. The method itself
            ' does not catch anything thrown by WriteEventErrorLog, so any such exception reaches
            ' the caller before the return below.
            WriteEventErrorLog("The Timezone is not present in our Tz list : " & val & ", Summary : " & subj)
            ' Signals "no mapping" with Nothing instead of throwing, so callers must test the
            ' result before using it as a zone identifier. Otherwise the failure surfaces later,
            ' wherever the missing name is first used.
            Return Nothing
        End If

    End Function

End Class
