#!/bin/bash
# Stand-in installation of the screen reader (a host program, not rebuilt): for each version given, lays out
# its program folder, its user settings with the language folders enu, PTB and deu, and its shared settings
# whose enu folder holds a ConfigNames.ini, where the installer looks under Mono (ProgramFiles is "",
# ApplicationData is $XDG_CONFIG_HOME or $HOME/.config, CommonApplicationData is /usr/share).
for version in "$@"; do
    mkdir -p "/Freedom Scientific/Jaws/$version" "${XDG_CONFIG_HOME:-$HOME/.config}/Freedom Scientific/jaws/$version/settings/"{enu,PTB,deu}
    shared="/usr/share/Freedom Scientific/jaws/$version/settings/enu"
    mkdir -p "$shared"
    printf '[ConfigNames]\nnotepad=notepad\nwordpad=wordpad\n' > "$shared/ConfigNames.ini"
done
