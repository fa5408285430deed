' TEMPORARY SCAFFOLD: signatures only so that the program compiles while the real parts are written.
' Each block is removed when its real part lands. Nothing here is working code.
