/* starts
   goes on */ class Dim { }
string s = "a // b"; // real
string v = @"C:\x"" still"; char q = '\'';
String Class = "say \"hi\""; int n = 0x1F;
#region R
string w = @"two
lines";
