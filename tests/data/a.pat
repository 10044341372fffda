NeoPaint Pattern File

2
255 0 0 0 0 0 0 0
1 1 1 1 1 1 1 1
