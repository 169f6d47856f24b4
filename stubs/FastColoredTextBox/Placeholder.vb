' Stand-in for the FastColoredTextBox library: only the members the program calls.
