/* Stands in for the distribution library FitLib8_x64.dll: the distribution object and the distribution kinds the
   stand-in's files share (a table distribution keeps its X and probability tables, n values each). */
typedef struct { int id; double a, b, c; int n[2]; double *table[2]; } Dist;

/* Per distribution: function name, argument count and the tables it writes (first to last, 2 for none). The first
   TABLE_KINDS are the table distributions, the others the parametric ones a fit tries. */
typedef struct { int id; const char *name; int args, first, last; } Kind;
extern const Kind FitLibKinds[];
#define TABLE_KINDS 5
#define ALL_KINDS 11
