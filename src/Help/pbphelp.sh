#!/bin/sh
# Help viewer for the program under Mono (MONO_HELP_VIEWER): Help.ShowHelp runs it with
# "<help file>::<topic>". xchm opens a topic as file:<help file>#xchm:/<topic>; without wx's
# system MIME table it types the .htm pages as HTML (with it, they show as source).
chm=$(printf '%s' "${1%%::*}" | tr '\\' '/')
topic="${1#*::}"
export wx_filesys_no_mimetypesmanager=1
if [ "$topic" = "$1" ]; then exec xchm "$chm"; fi
exec xchm "file:$(realpath "$chm")#xchm:/${topic#/}"
