/* Stands in for the distribution library FitLib8_x64.dll: the distribution object the stand-in's files share (a table
   distribution keeps its X and probability tables, n values each). */
typedef struct { int id; double a, b, c; int n[2]; double *table[2]; } Dist;
