using System;
using PNML;
using PNML.Collections;

namespace wellformedfreechoice
{
    /// <summary>
    /// Irreducible.
    /// Implements an int-based implementation of simple
    /// 2-dimensional rectangular matrix.
    /// IPNMLNodes are used (eg transitions or places eg named itemes) for indexing.
    /// </summary>
    public class NamedMatrix
    {
        /// <summary>
        /// Names identify rows and columns by node Id, and the string indexer finds them through
        /// these arrays.
        /// </summary>
        protected string[] rowNames; //index 0, row 0
        protected string[] colNames; //index 0, column 0
        protected int rowCount; //count of rows
        protected int colCount; //count of columns
        protected int[,] m; //the matrix.
        /// <summary>
        /// The number of rows in the matrix.
        /// </summary>
        public int Rows { get { return rowCount; } }
        /// <summary>
        /// The number of columns in the matrix.
        /// </summary>
        public int Cols { get { return colCount; } }

        /// <summary>
        /// Initializes a new instance of the <see cref="NamedMatrix"/> class.
        /// </summary>
        /// <param name="nrRows">The number of rows.</param>
        /// <param name="nrCols">The number of cols.</param>
        public NamedMatrix(int nrRows, int nrCols)
        {
            // Each array has one slot more than the count, and multiplyRow reads and writes that
            // extra column.
            rowNames = new string[nrRows + 1]; // Routines below count rows/cols from
            colNames = new string[nrCols + 1]; // index 1, so these arrays must have
            m = new int[nrRows + 1, nrCols + 1]; // 1 extra row, col for convenience
            rowCount = nrRows;
            colCount = nrCols;
            // Default names are the index numbers as strings, so a matrix built without real Ids
            // still gives unique names.
            for (int i = 0; i < Math.Max(colCount, rowCount); i++)
            {
                if (i < rowCount)
                    SetRowName(i, i.ToString());
                if (i < colCount)
                    SetColName(i, i.ToString());
            }
        }
        #region Properties

        /// <summary>
        /// Returns the name of the named matrix row at a certain index.
        /// </summary>
        /// <param name="index">The index.</param>
        public string RowName(int index)
        {
            if (index >= 0 && index < rowCount)
                return rowNames[index];
            else
                throw (new Exception("Row Index out of Bounds!"));
        }
        /// <summary>
        /// Sets the name of a row at a certain index.
        /// </summary>
        /// <param name="index">The index.</param>
        /// <param name="Value">The value.</param>
        public void SetRowName(int index, string Value)
        {
            if (index >= 0 && index < rowCount)
                rowNames[index] = Value;
            else
                throw (new Exception("Row Index out of Bounds!"));
        }
        /// <summary>
        /// Returns the column name at a certain index.
        /// </summary>
        /// <param name="index">The index.</param>
        public string ColName(int index)
        {
            if (index >= 0 && index < colCount)
                return colNames[index];
            else
                throw (new Exception("Col Index out of Bounds!"));
        }
        /// <summary>
        /// Sets the name of a column at a certain index.
        /// </summary>
        /// <param name="index">The index.</param>
        /// <param name="Value">The value.</param>
        public void SetColName(int index, string Value)
        {
            if (index >= 0 && index < colCount)
                colNames[index] = Value;
            else
                throw (new Exception("Col Index out of Bounds!"));
        }
        /// <summary>
        /// Gets the row number of a given row in the matrix, using string search.
        /// </summary>
        /// <param name="row">The row.</param>
        public int rowNr(string row)
        {
            // Returns -1 when the name is not present, and indexing with -1 then throws.
            return Array.IndexOf(rowNames, row);
        }
        /// <summary>
        /// Gets the col number of a given col in the matrix, using string search.
        /// </summary>
        /// <param name="col">The col.</param>
        public int colNr(string col)
        {
            return Array.IndexOf(colNames, col);
        }
        /// <summary>
        /// Gets or sets the value at a certain named position.
        /// </summary>
        public int this[string row, string col]
        {
            get
            {
                // Both lookups are linear searches over the names, so each named access costs
                // O(rows + cols).
                return this[this.rowNr(row), this.colNr(col)];
            }
            set
            {
                this[this.rowNr(row), this.colNr(col)] = value;
            }
        }
        /// <summary>
        /// Returns the value at a certain position.
        /// </summary>
        public int this[int row, int col]
        {
            get
            {
                return m[row, col];
            }
            set
            {
                m[row, col] = value;
            }
        }

        #endregion

        #region Row Ops

        /// <summary>
        /// Echechelon formization of the matrix.
        /// </summary>
        /// <returns>The transition matrix; this matrix itself is brought into echelon form.</returns>
        /// <remarks>
        /// In short,
        /// M * Basis = Echelon => Basis * M = Echechelon
        /// In long,
        /// Given a matrix M with columns that are a basis for
        /// the space of solutions to a set of equalities, M*X=0
        /// finds the Echelon form of the matrix, and
        /// Basis^T * M = Echechelon
        /// Basis^T is also a solution matrix, same space of solutions.
        /// </remarks>
        public NamedMatrix ToEchechelonForm()
        {
            // Gauss-Jordan elimination on integers. The output starts as the identity matrix and
            // receives every row operation, so it records the combination of rows that led to each
            // echelon row.
            int r = 0; //current row
            int c = 0; //current column
            int k = 0; //swap index.
            NamedMatrix output = new NamedMatrix(rowCount, rowCount);
            // The output is square over the rows and takes the row names for its columns as well.
            for (int i = 0; i <= rowCount - 1; i++)
            {
                output.SetRowName(i, RowName(i));
                output.SetColName(i, RowName(i));
                output[i, i] = 1;
            }
            while (r < rowCount && c < colCount)
            {
                k = 0;
                // Looks for a lower row with a nonzero entry in this column. When none is found,
                // k falls back to the last row, and that swap may leave a zero pivot.
                if (this[r, c] == 0)
                {
                    k = r + 1;
                    bool searching = true;
                    while (k < rowCount && searching != false)
                    {
                        if (this[k, c] != 0)
                            searching = false;
                        else
                            k++;
                    }
                    if (k == rowCount)
                        k--;
                    InterChangeRows(k, r, output);
                }
                // Columns that have no nonzero pivot are skipped without moving r.
                if (this[r, c] != 0)
                {
                    // The pivot row is scaled by the sign of the pivot, so the pivot becomes
                    // positive and every value stays an exact integer.
                    multiplyRow(r, Math.Sign(this[r, c]), output);
                    k = 0;
                    while (k <= rowCount - 1)
                    {
                        // Clears column c in every other row, which gives reduced echelon form.
                        if (k != r && this[k, c] != 0)
                        {
                            int a = this[k, c];
                            multiplyRow(k, this[r, c], output);
                            AddRows(k, r, -a, output);
                        }
                        k++;
                    }
                    r++;
                }
                c++;
            }
            return output; 
        }

        /// <summary>
        /// Interchange two rows.
        /// </summary>
        /// <param name="row1">The row1.</param>
        /// <param name="row2">The row2.</param>
        public void InterChangeRows(int row1, int row2, NamedMatrix m)
        {
            int temp;
            for (int i = 0; i <= colCount - 1; i++)
            {
                temp = this[row1, i];
                this[row1, i] = this[row2, i];
                this[row2, i] = temp;
            }
            string str = RowName(row1);
            this.SetRowName(row1, RowName(row2));
            this.SetRowName(row2, str);
            // Applies the same operation to the companion matrix and passes null, so it never
            // recurses further than one level.
            if (m != null)
                m.InterChangeRows(row1, row2, null);
        }
        
        /// <summary>
        /// Multiply a row by a scalar.
        /// </summary>
        /// <param name="row">The row.</param>
        /// <param name="scalar">The scalar.</param>
        public void multiplyRow(int row, double scalar, NamedMatrix m)
        {
            // Scaling by 1 does nothing, so the companion matrix is skipped too.
            if (scalar != 1)
            {
                if (m != null)
                    m.multiplyRow(row, scalar, null);
                // The loop bound includes colCount, which reaches the extra column allocated in
                // the constructor.
                for (int i = 0; i <= colCount; i++)
                    this[row, i] = Convert.ToInt32(Math.Floor(scalar * this[row, i]));
            }
        }

        /// <summary>
        /// Adds the result of one row to row2.
        /// </summary>
        /// <param name="row1">Resulting row.</param>
        /// <param name="row2">Added row.</param>
        /// <param name="scalar">The amount of times row2 needs to be added
        /// to row1. (negative values are allowed)</param>
        public void AddRows(int row1, int row2, double scalar, NamedMatrix m)
        {
            // A scalar of zero changes nothing, so the work is skipped.
            if (scalar != 0)
            {
                if (m != null)
                    m.AddRows(row1, row2, scalar, null);
                for (int i = 0; i <= colCount - 1; i++)
                    this[row1, i] = Convert.ToInt32(Math.Floor(this[row1, i] + scalar * this[row2, i]));
            }                
        }

        #endregion

        #region System.Object member overrides

        /// <summary>
        /// Returns a string representation of this instance.
        /// </summary>
        public override string ToString()
        {
            String output = "";
            for (int rowind = 0; rowind < rowCount ; rowind ++)
            {
                int colind=0;
                output = output + RowName(rowind) + ":";
                while(colind < this.colCount)
                {
                    output = output + " " + this[rowind, colind];
                    colind++;
                }
                output = output + System.Environment.NewLine;
            }
            return output;
        }

        #endregion

        public NamedMatrix Clone()
        {
            // A new matrix with the same names and values.
            NamedMatrix output = new NamedMatrix(this.Rows, this.Cols);
            for (int rowind = 0; rowind < output.Rows; rowind++)
            {
                output.SetRowName(rowind, RowName(rowind));
                for (int colind = 0; colind < output.Cols; colind++)
                {
                    output.SetColName(colind, ColName(colind));
                    output[rowind, colind] = this[rowind, colind];
                }               
            }

            return output;
        }

        public NamedMatrix Transpose()
        {
            // Rows and columns swap, together with their names, so the rows of the result are
            // transitions.
            NamedMatrix output = new NamedMatrix(this.Cols, this.Rows);
            for (int rowind = 0; rowind < this.Rows; rowind++)
            {
                output.SetColName(rowind, RowName(rowind));
                for (int colind = 0; colind < this.Cols; colind++)
                {
                    output.SetRowName(colind, ColName(colind));                        
                    output[colind, rowind] = this[rowind, colind];
                }
            }

            return output;
        }
    }

    /// <summary>
    /// Irreducible.
    /// Special implementation of analysis on incidence matrices induced
    /// by PNMLSelections.
    /// </summary>
    public class IncidenceMatrix : NamedMatrix
    {
        private readonly IPNMLSelectionRO _selection;

        protected IPNMLSelectionRO selection
        {
            get
            {
                return _selection;
            }
        }

        /// <summary>
        /// Rows are places and columns are transitions, in the enumeration order of the selection.
        /// </summary>
        public IncidenceMatrix(IPNMLSelectionRO sel) 
            : base(sel.Places.Count, sel.Transitions.Count)
        {
            _selection = sel;
            makeIncidenceMatrix();
        }

        public PNMLs<PNMLPlace> giveDependentPlaces()
        {
            // Fewer than two places cannot have one place depending on another.
            if (selection.Places.Count < 2)
                return new PNMLs<PNMLPlace>();
            if (Rows == 0 || Cols == 0)
                return new PNMLs<PNMLPlace>();
            int i = 0; //iteration index
            PNMLs<PNMLPlace> output = new PNMLs<PNMLPlace>();
            PNMLs<PNMLPlace> zeroplaces = new PNMLs<PNMLPlace>();
            // Brings this matrix into echelon form in place, and eMatrix holds the row
            // combinations. The zero-row scan below therefore reads the reduced matrix.
            NamedMatrix eMatrix = ToEchechelonForm();
            // Find the places that have only zeroes as row in the incidence matrix
            // i.e places whose token count is not changed by any transition.
            for (; i < Rows; i++)
            {
                int j = 0;
                int limit = Cols;
                bool allZero = true;
                for (; j < limit && allZero != false; j++)
                {
                    if (this[i, j] != 0)
                        allZero = false;
                }
                // if true, no transition changes the token count of the place.
                if (allZero)
                {
                    PNMLPlace onezeroplace;
                    onezeroplace = (PNMLPlace)selection.Net.Document.
                        NetElementByID(RowName(i));
                    zeroplaces.Add(onezeroplace);
                }
            }
            // Keep the places that are a positive linear combination of other
            // places and that are connected to at least one transition.
            foreach (PNMLPlace oneP in zeroplaces)
            {
                // A zero row alone does not select a place: its combination row must show it as a
                // positive combination of other places. A place with no arcs is never returned.
                if (IsPositiveLinearCombination(oneP, eMatrix, this))
                {
                    if ((! oneP.Preset.IsEmpty) ||
                       (! oneP.Postset.IsEmpty))
                    {
                        output.Add(oneP);
                    }
                }
            }
            return output;
        }
        public bool IsPositiveLinearCombination(PNMLNode n, NamedMatrix O, NamedMatrix M)
        {
            // O is normalized in place, so its sign may flip for rowIndex.
            bool returnThis=true;//false as soon as a positive value is found outside the node's own column
            int c = 0; //count of non-zero values in the row in the echelon normal form of the matrix
            int c2=0;//loop index
            int rowIndex = M.rowNr(n.Id);
            int colIndex = O.colNr(n.Id);
            // Flips the row so that the node's own coefficient is positive before the signs are
            // checked.
            if(O[rowIndex,colIndex] < 0)
                O.multiplyRow(rowIndex, -1, null);
            while(c2 < O.Cols && returnThis)
            {
                if(c2 != colIndex )
                {
                    returnThis = (O[rowIndex, c2] > 0) ? false : returnThis;
                    if (O[rowIndex, c2] < 0) c++;                                        
                }
                c2++;
            }
            // True only when the node's own coefficient is positive, no other coefficient is positive, and at
            // least one other coefficient is negative. For example, [-1, 1, -2] becomes [1, -1, 2]
            // after the flip and fails, while [1, -1, -1] passes.
            return (returnThis && O[rowIndex, colIndex] > 0 && c> 0);
        }

        /// <summary>
        /// Does the same analysis as giveDependentPlaces, on the transpose, so that transitions
        /// become rows.
        /// </summary>
        public PNMLs<PNMLTransition> giveDependentTransitions()
        {
            if (selection.Transitions.Count < 2)
                return new PNMLs<PNMLTransition>();
            // Reduction runs on the transpose, so this matrix keeps its values. Only the transpose
            // is changed.
            NamedMatrix TMatrix = Transpose();
            if (TMatrix.Cols == 0 || TMatrix.Rows == 0)
                return new PNMLs<PNMLTransition>();
            int i = 0; //Iteration index
            PNMLs<PNMLTransition> output = new PNMLs<PNMLTransition>();
            PNMLs<PNMLTransition> zeroTransitions = new PNMLs<PNMLTransition>();
            NamedMatrix eMatrix = TMatrix.ToEchechelonForm();

            // Find the transitions that have only zeroes as row in the TMatrix
            // i.e transitions that do not change the marking.
            for (; i < TMatrix.Rows; i++)
            {
                int j = 0;
                int limit = TMatrix.Cols;
                bool mayStop = true;
                for (; j < limit && mayStop != false; j++)
                {
                    if (TMatrix[i, j] != 0)
                        mayStop = false;
                }
                // if true, the transition has only zeroes in its row.
                if (mayStop)
                {
                    PNMLTransition onezeroTransition=(PNMLTransition)selection.Net.Document.
                        NetElementByID(TMatrix.RowName(i));
                    zeroTransitions.Add(onezeroTransition);
                }
            }

            /* (1) Check whether the transition is a positive
                     linear combination of other transitions. Then, it is an unwanted
                     transition within the net.
             */
            foreach (PNMLTransition oneT in zeroTransitions)
            {
                if (IsPositiveLinearCombination(oneT, eMatrix, TMatrix))
                {
                    if ((! oneT.Preset.IsEmpty) ||
                       (! oneT.Postset.IsEmpty))
                    {
                        output.Add(oneT);
                    }
                }
            }
            return output;
        }

        /// <summary>
        /// Fills the incidence matrix from the selection.
        /// </summary>
        protected void makeIncidenceMatrix()
        {
            IPNMLsCountableRO<PNMLPlace> Plcs = this.selection.Places;
            IPNMLsCountableRO<PNMLTransition> Trns = this.selection.Transitions;
            int i = 0;
            foreach (PNMLPlace P in Plcs)
            {
                SetRowName(i, P.Id);
                i++;
            }
            i = 0;
            foreach (PNMLTransition T in Trns)
            {
                SetColName(i, T.Id);
                i++;
            }            
            foreach (PNMLTransPlaceArc A in selection.Arcs)
            {
                // Only arcs whose place and transition are both in the selection contribute.
                // Parallel arcs add up.
                bool test = (Plcs.Contains(A.placeNode.MyPlace) && Trns.Contains(A.transNode));
                if (test)
                {
                    // Entry value = tokens produced into the place minus tokens consumed from it.
                    // An arc that consumes 2 gives -2.
                    this[A.placeNode.Id, A.transNode.Id]
                        = this[A.placeNode.Id, A.transNode.Id]
                        + A.NrTokensProduced - A.NrTokensConsumed;
                }
            }
        }

    }
}
