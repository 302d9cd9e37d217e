namespace PNML.Collections 
{
    /// <summary>
    /// The type of predicates on <see cref="T"/>.
    /// </summary>
    public delegate bool PNMLPredicate<T>(T value);

    /// <summary>
    /// The type of transformation functions on <see cref="T"/>.
    /// </summary>
    public delegate T PNMLTransformer<T>(T value);

    /// <summary>
    /// The type of providers of <see cref="T"/>.
    /// </summary>
    public delegate T PNMLProvider<T>();

    /// <summary>
    /// The type of converters from type <see cref="T"/> to type <see cref="U"/>.
    /// </summary>
    public delegate U PNMLConverter<T,U>(T value);

    /// <summary>
    /// The type of comparison functions on <see cref="T"/>.
    /// </summary>
    public delegate int PNMLComparator<T>(T n1, T n2);
}
