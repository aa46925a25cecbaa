namespace CsLib
{
    /* A small C# class. */
    public class Class1
    {
        public int Count { get; set; }

        public string Greet(string name)
        {
            // say hello
            return "Hi " + name;
        }
    }
}
