' TEMPORARY SCAFFOLD: signatures only so that the program compiles while the real stand-ins are written.
' Each block is removed when its real stand-in lands. Nothing here is a working stand-in.

