#!/bin/bash
# Writes $2, a .res file that holds $1 (the page's static markup) as the Win32 resource 101 of type
# 0xEBB, which ReadStringResource reads: an empty entry, then a 32-byte header and the bytes.
n=$(wc -c < "$1")
{
  printf '\0\0\0\0\040\0\0\0\377\377\0\0\377\377\0\0\0\0\0\0\0\0\0\0\0\0\0\0\0\0\0\0'
  printf "\\$(printf %03o $((n & 255)))\\$(printf %03o $((n >> 8 & 255)))\\$(printf %03o $((n >> 16 & 255)))\\$(printf %03o $((n >> 24 & 255)))"
  printf '\040\0\0\0\377\377\273\016\377\377\145\0\0\0\0\0\060\0\0\0\0\0\0\0\0\0\0\0'
  cat "$1"
  head -c $(((4 - n % 4) % 4)) /dev/zero
} > "$2"
