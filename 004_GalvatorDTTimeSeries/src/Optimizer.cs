using System;
using System.Linq;

namespace Galvator.DT.TimeSeries
{
    /// <summary>
    /// Maximizes a function by Newton steps with numerical derivatives, falling back to a line
    /// search along the gradient.
    /// </summary>
    public class Optimizer
    {
        #region parameters

        private double[] _InitialValues;


        // Variables
        // Dimension
        public int Dim { get; private set; }

        // Initial values (starting point)
        public double[] InitialValues
        {
            // An empty array is returned before a value is set.
            get { return _InitialValues ?? new double[0]; }
            set
            {
                // The dimension must be assigned before this setter runs; the constructor keeps
                // that order.
                if (value.Length != Dim)
                    throw new Exception("Invalid size of initialValues");
                _InitialValues = value;
            }
        }

        // Function to optimize (maximized)
        public Func<double[], double> FunctionOptimized { get; private set; }

        //smallest change of X that still counts as movement
        public double Delta { get; set; } // 1e-8

        //step used for the numerical derivatives
        public double DeltaDiff { get; set; } //1e-6

        //smallest improvement of Y that is worth another iteration
        public double Epsilon { get; set; } // 1e-8

        //how many iterations we try at most
        public int MaxIterations { get; set; } // 500

        //time limit in milliseconds
        public int MaxTime { get; set; } // 200000

        //If true, a Newton step is tried first and the line search along the gradient
        //is only a fall back when it does not improve the function value.
        //If false, only the line search along the gradient is used.
        public bool EnableMultivariate { get; set; }

        #endregion

        public Optimizer(int dim, Func<double[], double> functionOptimized, double[] initialValues,
                            double delta = 1e-8, double deltaDiff = 1e-6, double epsilon = 1e-8, int maxIterations = 500,
                            int maxTime = 200000, bool enableMultivariate = true)
        {
            Dim = dim;
            FunctionOptimized = functionOptimized;
            InitialValues = initialValues;
            Delta = delta;
            DeltaDiff = deltaDiff;
            Epsilon = epsilon;
            MaxIterations = maxIterations;
            MaxTime = maxTime;
            EnableMultivariate = enableMultivariate;
        }

        // Optimize
        public Tuple<double[], double> Optimize()
        {
            double[] X1 = new double[Dim]; //current best guess
            InitialValues.CopyTo(X1, 0);

            double[] X0 = new double[Dim]; //previous guess

            double Y0, Y1;
            Y1 = FunctionOptimized(X1);

            //do not search forever (we will search MaxTime milliseconds)
            DateTime BreakValues = DateTime.Now.AddMilliseconds(MaxTime);

            // Stops on a worse value, negligible gain, no movement, the iteration limit or the
            // time limit.
            for (int i = 0; i < MaxIterations; ++i)
            {
                UIRefresher.RefreshUI();

                X1.CopyTo(X0, 0);
                Y0 = Y1;
                UpdateX(X0, Y0, X1, out Y1); //X1 is now the new best guess, Y1 is its value

                //if something bad happened, then just go with the last one
                if ((Y1 < Y0) || double.IsNaN(Y1))
                {
                    X0.CopyTo(X1, 0);
                    Y1 = Y0;
                    break;
                }

                //if the improvement is negligible, then we're done
                if (Y1 < Y0 + Epsilon)
                    break;

                //if we aren't getting anywere then we've done all we can do
                bool found_movement = false;
                for (int j = 0; j < Dim; ++j)
                    if ((X1[j] >= X0[j] + Delta) || (X1[j] <= X0[j] - Delta))
                        found_movement = true;
                if (!found_movement)
                    break;
                // The clock is checked only every fifth iteration.
                if (i % 5 == 0)
                    if (DateTime.Now > BreakValues)
                        break;
            }
            return new Tuple<double[], double>(X1, Y1);
        }

        // Solve linear equation
        private void SolveLinearEquasion(double[,] A, double[] b, int N, double[] x)
        {
            //output vector x such that A*x = b

            double[][] LU = new double[N][];
            int[] permutations = new int[N];
            for (int i = 0; i < N; ++i) //copy A into a 2D array
            {
                permutations[i] = i;
                LU[i] = new double[N];
                for (int j = 0; j < N; ++j)
                    LU[i][j] = A[i, j];
            }
            for (int i = 0; i < N; ++i) //for every diagonal element A[i][i]
            {
                //make a the maximal value in among all values A[j][i] for j not less then i, and they only swap places
                // if they're on top of each other
                int maxi = i;
                for (int j = i + 1; j < N; ++j)
                    if (Math.Abs(LU[j][i]) > Math.Abs(LU[maxi][i]))
                        maxi = j;
                if (i != maxi)
                {
                    //we just swap the pointers here, not the values of the array, to save time
                    double[] tmp = LU[i];
                    LU[i] = LU[maxi];
                    LU[maxi] = tmp;
                    int tmpi = permutations[i];
                    permutations[i] = permutations[maxi];
                    permutations[maxi] = tmpi;
                }

                //A*x=b isn't solvable iff A is not invertible, which only occurs if the diagonal has a 0.
                if (LU[i][i] == 0) // singular
                    throw new Optimizer.NotInvertibleException();


                //now we kind of factor it, by making x[j]/=A[i][i] for j>=i+1
                for (int j = i + 1; j < N; ++j)
                {
                    LU[j][i] /= LU[i][i];
                    for (int k = i + 1; k < N; ++k)
                        LU[j][k] -= LU[j][i] * LU[i][k];
                }
            }

            for (int i = 0; i < N; ++i) //permute b according to our swaps
            {
                // Forward substitution on the permuted b, using the unit lower factor.
                x[i] = b[permutations[i]];
                for (int j = 0; j < i; ++j)
                    x[i] -= LU[i][j] * x[j];
            }

            //what remains is to solve Ux = z, where A=LU and Lz=b.
            for (int i = N - 1; i >= 0; --i)
            {
                for (int j = i + 1; j < N; ++j)
                    x[i] -= LU[i][j] * x[j];
                //this is the one time we divide by A[i][i].
                x[i] = x[i] / LU[i][i];
            }
        }

        // Compute the next guess X1 from X0
        private void UpdateX(double[] X0, double Y0, double[] X1, out double Y1)
        {
            double[] Df = new double[Dim];	//Df = DF(x)
            double[,] D2f = new double[Dim, Dim]; //D2f = D2F(x)


            ApproximateDerivatives(X0, Y0, Df, D2f);

            double[] h = new double[Dim]; //how much we want to change x

            if (EnableMultivariate)
            {
                try
                {
                    // The Newton step solves H*h = g; at a maximum H is negative definite and X0−h
                    // moves uphill.
                    SolveLinearEquasion(D2f, Df, Dim, h);
                }
                //when the best we can do is an ill-conditioned matrix, then just try something else
                catch (NotInvertibleException)
                {
                    //we go up a distance of delta in the gradient of f
                    for (int j = 0; j < Dim; ++j)
                        h[j] = (-Delta) * Df[j];
                }

                for (int j = 0; j < Dim; ++j)
                    X1[j] = X0[j] - h[j];
                Y1 = FunctionOptimized(X1);	//X1 = the new guess

                //if the function value did not go up enough, or if we don't have a finite result, try something different.
            }
            else
                Y1 = Double.NaN;

            // The line search runs when the Newton step gains less than Epsilon.
            if (Y1 < Y0 + Epsilon || Double.IsNaN(Y1))
            {
                double[] newX1 = new double[Dim]; //will succeed X1
                double newY1;
                UpdateX_univariate(X0, Y0, newX1, out newY1, Df, D2f);	//we try a step along the gradient
                // When Y1 is NaN the line search result is always taken.
                if (newY1 > Y1 || Double.IsNaN(Y1))
                {
                    newX1.CopyTo(X1, 0);
                    Y1 = newY1;
                }
            }
        }

        // Line search along the gradient
        private void UpdateX_univariate(double[] X0, double Y0, double[] X1, out double Y1, double[] D1, double[,] D2)
        {
            double A1 = D1.Sum(x => x * x);
            double A2 = 0;
            for (int i = 0; i < Dim; i++)
            {
                double Sum = 0;
                for (int j = 0; j < Dim; j++)
                    Sum += D2[i, j] * D1[j]; //D2[i,j] is d^2(F)/dxdy, and D1[i] = DF(some x,y)

                A2 += D1[i] * Sum;
            }
            if (A2 < 0) //the function is concave along the gradient
                for (int i = 0; i < Dim; i++)
                    X1[i] = X0[i] - A1 / A2 * D1[i]; //optimal step of the quadratic approximation along the gradient
            else
                for (int i = 0; i < Dim; i++)
                    X1[i] = X0[i] + D1[i]; //step in the direction of the gradient

            Y1 = FunctionOptimized(X1); //our evaluation

            double MaxDist = 0; //we must find the distance between our old guess and our new guess.
            for (int i = 0; i < Dim; ++i)
                MaxDist = Math.Max(MaxDist, Math.Abs(X0[i] - X1[i]));
            // Halves the step until the value improves or the step becomes smaller than Delta.
            while ((Y1 < Y0 + Epsilon || Double.IsNaN(Y1)) && MaxDist > Delta)
            {
                UIRefresher.RefreshUI();
                for (int i = 0; i < Dim; ++i)
                    X1[i] = (X0[i] + X1[i]) / 2; //halve the step
                Y1 = FunctionOptimized(X1);
                MaxDist = MaxDist / 2;
            }
        }

        private void CorrectInfinities(ref double x)
        {
            // Clamps derivatives to ±1/DeltaDiff, so the default 1e-6 gives ±1e6; infinities from
            // rejected points stay finite.
            if (x > 1 / DeltaDiff) x = 1 / DeltaDiff;
            if (x < -1 / DeltaDiff) x = -1 / DeltaDiff;
        }


        // Approximate derivatives of the function to optimize  
        private void ApproximateDerivatives(double[] X0, double Y0, double[] D1, double[,] D2)
        {
            // Approximate derivatives
            // D1 is the gradient and D2 the Hessian of the function
            // note that D2f[i,j] = D2f[j,i]
            double[] temp = new double[Dim]; //save a few cycles here!

            for (int i = 0; i < Dim; i++)
            {
                //take one step forward
                X0.CopyTo(temp, 0);
                double temp_Y0 = Y0;
                temp[i] = X0[i] + DeltaDiff;
                double Y_1right = FunctionOptimized(temp);

                //take one step backward
                temp[i] = X0[i] - DeltaDiff;
                double Y_1left = FunctionOptimized(temp);

                D1[i] = (Y_1right - Y_1left) / (2 * DeltaDiff);
                // Central second difference; error grows as the step shrinks.
                D2[i, i] = (Y_1left + Y_1right - 2 * temp_Y0) / (DeltaDiff * DeltaDiff);
                CorrectInfinities(ref D1[i]);
                CorrectInfinities(ref D2[i, i]);
                UIRefresher.RefreshUI();
                for (int j = i + 1; j < Dim; j++)
                {
                    temp[i] = X0[i] + DeltaDiff;
                    temp[j] = X0[j] + DeltaDiff;
                    double Y_2rightright = FunctionOptimized(temp);

                    temp[j] = X0[j] - DeltaDiff;
                    double Y_2rightleft = FunctionOptimized(temp);

                    temp[i] = X0[i] - DeltaDiff;
                    double Y_2leftleft = FunctionOptimized(temp);

                    temp[j] = X0[j] + DeltaDiff;
                    double Y_2leftright = FunctionOptimized(temp);

                    // Mixed partial from four corner points; the Hessian is filled symmetrically.
                    D2[j, i] = D2[i, j] = (Y_2leftleft + Y_2rightright - Y_2leftright - Y_2rightleft) / (4 * DeltaDiff * DeltaDiff);
                    CorrectInfinities(ref D2[i, j]);
                    CorrectInfinities(ref D2[j, i]);
                    UIRefresher.RefreshUI();
                }
            }
        }

        private class NotInvertibleException : Exception
        {
            public NotInvertibleException() { }
        }
    } //optimizer
}
