SNCUT2k.exe < SNCd
