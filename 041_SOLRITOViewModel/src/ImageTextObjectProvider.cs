namespace SOLRITO.ViewModel
{
    /// <summary>
    /// An entry of a combo box of the input: its text, the pack URI of its image (or null) and
    /// the value it stands for.
    /// </summary>
    public class ImageTextObjectProvider<T>
    {
        public ImageTextObjectProvider(string text, string imageSource, T obj)
        {
            Text = text;
            ImageSource = imageSource;
            Object = obj;
        }

        public string Text { get; }

        public string ImageSource { get; }

        public T Object { get; }

        public override string ToString()
        {
            return Text;
        }
    }
}
