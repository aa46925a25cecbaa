namespace Sample
{
    // The options dialog shows this sample.
    public class Greeter
    {
        public string Greet(string name)
        {
            if (name == "")
            {
                return "Hello, world";
            }
            return "Hello, " + name;
        }
    }
}
