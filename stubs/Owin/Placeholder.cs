// Stand-in for Owin: see README.md.
