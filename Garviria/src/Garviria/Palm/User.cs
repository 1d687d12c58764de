/*
 * Holds a user's name and numeric id; ToString yields the name, so null when unset.
 */
namespace Garviria.Palm {using System;using System.Diagnostics;


public class User {
public string m_pName;
public int m_Id;

public string Name {
	get { return(m_pName); }
	set { m_pName = value; }
}

public int Id {
	get { return(m_Id); }
	set { m_Id = value; }
}

public override String ToString() { return(m_pName); }
}
}
