/* Stands in for the distribution library FitLib8_x64.dll: the distribution object the stand-in's files share. */
typedef struct { int id; double a, b, c; } Dist;
