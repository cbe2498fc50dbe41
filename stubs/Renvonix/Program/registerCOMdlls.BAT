: Stand-in for the script of the Renvonix CAD program that registers its COM libraries, run by
: FrmLinkRenvonix as cmd.exe /C in this folder. There is no COM here: Bridador loads ValreVo.dll
: and ValreVo loads renvonix-api.dll from this folder by path, so it only checks that both are here.
test -f ValreVo.dll && test -f renvonix-api.dll
